' Bindable item pairing a media id with a caption and an image key. Each setter raises
' PropertyChanged with the property's name only when the value changes. The constructors assign
' through the properties, so values pass the same checks, though no handler can be attached during
' construction.
Imports System.ComponentModel

Namespace Media.Jump
    Public Class MediaJumpItem
        Implements INotifyPropertyChanged

        Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
        Protected Friend Sub NotifyPropertyChanged(propName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
        End Sub

        Private _MediaId As Integer
        Private _Caption As String
        Private _ImageKey As String

        Public Property MediaId As Integer
            Get
                Return _MediaId
            End Get
            Set(value As Integer)
                If Not _MediaId.Equals(value) Then
                    _MediaId = value
                    NotifyPropertyChanged("MediaId")
                End If
            End Set
        End Property

        Public Property Caption As String
            Get
                Return _Caption
            End Get
            Set(value As String)
                ' String.Equals is ordinal and case-sensitive, so changing "abc" to "ABC"
                ' notifies. While the stored value is Nothing, the setter always notifies, even
                ' when Nothing is assigned again.
                If _Caption Is Nothing OrElse Not _Caption.Equals(value) Then
                    _Caption = value
                    NotifyPropertyChanged("Caption")
                End If
            End Set
        End Property

        Public Property ImageKey As String
            Get
                Return _ImageKey
            End Get
            Set(value As String)
                If _ImageKey Is Nothing OrElse Not _ImageKey.Equals(value) Then
                    _ImageKey = value
                    NotifyPropertyChanged("ImageKey")
                End If
            End Set
        End Property


        Public Sub New()
        End Sub

        Public Sub New(copyFromJump As MediaJumpItem)
            ' A Nothing source leaves the new item at its defaults: id 0 and both strings Nothing.
            If copyFromJump Is Nothing Then Return
            With copyFromJump
                Me.MediaId = .MediaId
                Me.Caption = .Caption
                Me.ImageKey = .ImageKey
            End With
        End Sub

        Public Sub New(mediaId As Integer, caption As String, imageKey As String)
            Me.MediaId = mediaId
            Me.Caption = caption
            Me.ImageKey = imageKey
        End Sub

    End Class
End Namespace
