Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>The images of My/ImageResources.resx.</summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Class ImageResources

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("GaldeLio.MyriadAutoPlayer5.ImageResources", GetType(ImageResources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>A new bitmap on every read, shown while an item has no picture.</summary>
        Friend Shared ReadOnly Property NoImage() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NoImage"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Class
End Namespace
