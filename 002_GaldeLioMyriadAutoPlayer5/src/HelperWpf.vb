' Gathers WPF helpers for packing colors, forcing a dispatcher pass, searching the visual tree,
' finding open windows, placing and clamping windows, changing z-order and title-bar buttons
' through user32, refreshing Prism command CanExecute state and showing top-most message boxes.
' The centering helpers share one rule: a window's size is its ActualWidth/ActualHeight, or
' Width/Height before layout, and nothing moves if that is NaN, infinite or zero. WindowCenterer
' calls CenterOverElement again on every SizeChanged. The style and z-order helpers act on the
' window's native handle.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Interop
Imports System.Windows.Media
Imports System.Windows.Threading
Imports Prism.Commands
Friend Module HelperWpf


	' Miscellanous functions for WPF

	Private Const GWL_STYLE As Integer = -16 ' change window style
	Private Const WS_MAXIMIZEBOX As Integer = &H10000  ' maximize button
	Private Const WS_MINIMIZEBOX As Integer = &H20000  ' minimize  button

	Private Declare Function SetWindowPos Lib "user32.dll" (
	 ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr,
	  ByVal X As Integer,
	  ByVal Y As Integer,
	  ByVal cx As Integer,
	  ByVal cy As Integer,
	  ByVal uFlags As UInteger
 ) As Boolean

	Private Const SWP_NOSIZE As UInteger = &H1
	Private Const SWP_NOMOVE As UInteger = &H2
	Private ReadOnly HWND_BOTTOM As New IntPtr(1)
	Private ReadOnly HWND_TOP As New IntPtr(0)

	''' <summary>
	''' The bytes go in B, G, R, A order and BitConverter reads them in machine order, so on a
	''' little-endian machine A=255, R=1, G=2, B=3 gives &amp;HFF010203, with alpha in the top byte.
	''' </summary>
	Friend Function ToArgb(ByRef color As System.Windows.Media.Color) As Integer
		Return BitConverter.ToInt32(New Byte() {color.B, color.G, color.R, color.A}, 0)
	End Function

	''' <summary>
	''' Same packing with the top byte forced to zero, so alpha is dropped: A=255, R=1, G=2, B=3
	''' gives &amp;H00010203.
	''' </summary>
	Friend Function ToRgb(ByRef color As System.Windows.Media.Color) As Integer
		Return BitConverter.ToInt32(New Byte() {color.B, color.G, color.R, 0}, 0)
	End Function

	Private Sub EmptyMethod()
		' This intentionally does nothing
	End Sub

	''' <summary>
	''' Invoke is synchronous, so it returns only after the dispatcher has run work queued ahead of
	''' the no-op at Render priority or higher, such as pending layout and rendering. Exceptions are
	''' swallowed.
	''' </summary>
	Friend Sub Refresh(ByVal uiElement As UIElement)
		Try
			uiElement.Dispatcher.Invoke(DispatcherPriority.Render, New Action(AddressOf EmptyMethod))
		Catch ex As Exception

		End Try
	End Sub

	''' <summary>
	''' Returns the nearest ancestor that is a T, never child itself, and returns Nothing once the
	''' root is passed.
	''' </summary>
	Friend Function FindParent(Of T As DependencyObject)(ByVal child As DependencyObject) As T
		Dim parentObject As DependencyObject = VisualTreeHelper.GetParent(child)
		If parentObject Is Nothing Then Return Nothing

		Dim parent As T = TryCast(parentObject, T)
		If parent IsNot Nothing Then
			Return parent
		Else
			Return FindParent(Of T)(parentObject)
		End If
	End Function

	''' <summary>
	''' Depth-first pre-order: each child is tested before its descendants, and a child's whole
	''' subtree is searched before the next sibling. The first match in that order is returned,
	''' never obj itself.
	''' </summary>
	Friend Function FindVisualChild(Of TChildItem As DependencyObject)(ByVal obj As DependencyObject) As TChildItem
		If obj Is Nothing Then Return Nothing

		For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(obj) - 1
			Dim child As DependencyObject = VisualTreeHelper.GetChild(obj, i)
			If child IsNot Nothing AndAlso TypeOf child Is TChildItem Then
				Return CType(child, TChildItem)
			End If

			Dim childOfChild As TChildItem = FindVisualChild(Of TChildItem)(child)
			If childOfChild IsNot Nothing Then
				Return childOfChild
			End If
		Next

		Return Nothing
	End Function

	''' <summary>
	''' Returns the first descendant of type T whose Name equals childName, or the first T when
	''' childName is null or empty. Only children that are not T are searched into, so a T with
	''' another name ends its branch and a match nested inside it is not found.
	''' </summary>
	Public Function FindVisualChild(Of T As DependencyObject)(ByVal parent As DependencyObject, ByVal childName As String) As T
		' Confirm parent is valid.
		If parent Is Nothing Then Return Nothing

		Dim foundChild As T = Nothing

		Dim childrenCount As Integer = VisualTreeHelper.GetChildrenCount(parent)

		For i As Integer = 0 To childrenCount - 1
			Dim child As DependencyObject = VisualTreeHelper.GetChild(parent, i)
			Dim typedChild As T = TryCast(child, T)
			If typedChild Is Nothing Then
				foundChild = FindVisualChild(Of T)(child, childName)
				' If the child is not found in the parent, move on.
				If foundChild Is Nothing Then
					Continue For
				End If
				Exit For
			ElseIf Not String.IsNullOrEmpty(childName) Then
				Dim frameworkElement As FrameworkElement = TryCast(child, FrameworkElement)
				If Not frameworkElement Is Nothing AndAlso frameworkElement.Name = childName Then
					foundChild = CType(child, T)
					Exit For
				End If
			Else
				' Child element found.
				foundChild = CType(child, T)
				Exit For
			End If
		Next

		Return foundChild

	End Function

	''' <summary>
	''' Lazily yields every descendant of type T, parent excluded, in the same pre-order as
	''' FindVisualChild, including matches nested in other matches.
	''' </summary>
	Friend Iterator Function FindVisualChildren(Of T As DependencyObject)(ByVal parent As DependencyObject) As IEnumerable(Of T)
		If parent Is Nothing Then Return

		For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(parent) - 1
			Dim child As DependencyObject = VisualTreeHelper.GetChild(parent, i)
			If child IsNot Nothing AndAlso TypeOf child Is T Then
				Yield DirectCast(child, T)
			End If

			For Each childOfChild As T In FindVisualChildren(Of T)(child)
				Yield childOfChild
			Next
		Next
	End Function

	''' <summary>
	''' Direct children are tested here, and deeper ones come from the unnamed overload filtered by
	''' name, so each matching element is yielded once. An empty childName matches elements whose
	''' Name is empty.
	''' </summary>
	Friend Iterator Function FindVisualChildren(Of T As DependencyObject)(ByVal parent As DependencyObject, ByVal childName As String) As IEnumerable(Of T)
		If parent Is Nothing Then Return

		For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(parent) - 1
			Dim child As DependencyObject = VisualTreeHelper.GetChild(parent, i)
			If child IsNot Nothing AndAlso TypeOf child Is T Then
				Dim frameworkElement As FrameworkElement = TryCast(child, FrameworkElement)
				If frameworkElement IsNot Nothing AndAlso frameworkElement.Name = childName Then
					Yield DirectCast(child, T)
				End If
			End If

			For Each childOfChild As T In FindVisualChildren(Of T)(child)
				Dim childElement As FrameworkElement = TryCast(childOfChild, FrameworkElement)
				If childElement IsNot Nothing AndAlso childElement.Name = childName Then
					Yield childOfChild
				End If
			Next
		Next
	End Function


	''' <summary>
	''' Find whether a window is open.  Does not have to be a descendent of the current window.
	''' Returns first found.
	''' </summary>
	''' <typeparam name="T"></typeparam>
	''' <param name="name">Window must have a unique name.  Optional if it isn't specified.</param>
	''' <returns></returns>
	Friend Function IsWindowOpen(Of T As Window)(Optional ByVal name As String = "") As Boolean
		' String.Equals makes the name match exact and case-sensitive. Application.Current must
		' exist, and only this application's windows are searched.
		If (Not String.IsNullOrEmpty(name)) Then _
			Return Application.Current.Windows.OfType(Of T).Any(Function(w) w.Name.Equals(name))
		Return Application.Current.Windows.OfType(Of T).Any()
	End Function

	''' <summary>
	''' Gets an open window if it is open.  Does not have to be a descendent of the current window.
	''' Returns first found.
	''' </summary>
	''' <typeparam name="T"></typeparam>
	''' <param name="name">Window must have a unique name.  Optional if it isn't specified.</param>
	''' <returns>Nothing if it is not open.</returns>
	Friend Function GetExistingWindow(Of T As Window)(Optional ByVal name As String = "") As T
		If (Not String.IsNullOrEmpty(name)) Then _
			Return Application.Current.Windows.OfType(Of T).FirstOrDefault(Function(w) w.Name.Equals(name))
		Return Application.Current.Windows.OfType(Of T).FirstOrDefault()
	End Function

	''' <summary>
	''' Example: a rect with X=100 and W=800 and a 400-wide window give Left = 100 + (800 - 400) / 2
	''' = 300. Left and Top are clamped at 0, so a 500-wide window over a 300-wide rect at X=0 goes
	''' to 0, not -100.
	''' </summary>
	Friend Sub CenterOverRect(ByVal window As Window, ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double)
		If window Is Nothing Then Return
		With window

			' ActualWidth is 0 before the first layout, so the requested Width is used, and an
			' unset Width is NaN, which stops the method below.
			Dim windowWidth As Double = .ActualWidth
			If windowWidth = 0 Then windowWidth = .Width
			Dim windowHeight As Double = .ActualHeight
			If windowHeight = 0 Then windowHeight = .Height

			If Double.IsNaN(windowWidth) Or Double.IsNaN(windowHeight) Then Return
			If Double.IsInfinity(windowWidth) Or Double.IsInfinity(windowHeight) Then Return
			If windowWidth = 0 Or windowHeight = 0 Then Return

			Dim rect As New Rect(x, y, w, h)

			' A zero-size rect falls back to the owner's, and without one the window is left alone.
			If rect.Width = 0 AndAlso rect.Height = 0 Then
				rect = If(.Owner?.Clip?.Bounds, Rect.Empty)
			End If

			' This case is reached when the owner or its Clip is missing. A rect with only one
			' zero side is kept, and the window is centred over it.
			If rect.Equals(Rect.Empty) Then
				Return
			End If


			.Left = Math.Max(0, rect.X + (rect.Width - windowWidth) / 2)
			.Top = Math.Max(0, rect.Y + (rect.Height - windowHeight) / 2)

		End With
	End Sub

	''' <summary>
	''' Example: an element at (200, 100) in device-independent units, 600 wide, under a 400-wide
	''' window gives Left = 200 + (600 - 400) / 2 = 300, clamped at 0.
	''' </summary>
	Friend Sub CenterOverElement(ByVal window As Window, ByVal element As FrameworkElement)
		If window Is Nothing OrElse element Is Nothing Then Return
		With window

			Dim windowWidth As Double = .ActualWidth
			If windowWidth = 0 Then windowWidth = .Width
			Dim windowHeight As Double = .ActualHeight
			If windowHeight = 0 Then windowHeight = .Height


			If Double.IsNaN(windowWidth) Or Double.IsNaN(windowHeight) Then Return
			If Double.IsInfinity(windowWidth) Or Double.IsInfinity(windowHeight) Then Return
			If windowWidth = 0 Or windowHeight = 0 Then Return

			Dim temp As FrameworkElement = element
			If temp Is Nothing Then temp = .Owner
			If temp IsNot Nothing AndAlso temp.Dispatcher IsNot Nothing Then
				Try

					Dim pointToScreen As Point
					Dim source As PresentationSource
					Dim pointFromScreen As Point

					' The coordinates are read on the element's own dispatcher thread.
					' PointToScreen gives physical pixels, and TransformFromDevice converts them
					' to the device-independent units that Left and Top use. An element with no
					' presentation source throws, and the catch leaves the window where it was.
					temp.Dispatcher.Invoke(New Action(Sub()
														  pointToScreen = temp.PointToScreen(New Point(0, 0))
														  source = PresentationSource.FromVisual(temp)
														  pointFromScreen = source.CompositionTarget.TransformFromDevice.Transform(pointToScreen)
													  End Sub))
					.Left = Math.Max(0, pointFromScreen.X + (element.ActualWidth - windowWidth) / 2)
					.Top = Math.Max(0, pointFromScreen.Y + (element.ActualHeight - windowHeight) / 2)
				Catch ex As Exception

				End Try
			End If
		End With
	End Sub

	''' <summary>
	''' HWND_BOTTOM with NOMOVE and NOSIZE changes only the z-order and leaves position and size
	''' unchanged. Failures are swallowed.
	''' </summary>
	Public Sub SendWindowToBack(ByVal window As Window)
		' Send child windows to the back of the z-order, but do not remove them
		' from the top of the parent window
		Try
			window.Dispatcher.Invoke(New Action(Sub()
													Dim hWnd = New WindowInteropHelper(window).Handle
													Dim uFlags As UInteger = SWP_NOMOVE Or SWP_NOSIZE
													SetWindowPos(hWnd, HWND_BOTTOM, 0, 0, 0, 0, uFlags)
												End Sub))
		Catch ex As Exception

		End Try

	End Sub

	''' <summary>
	''' Clamps against the virtual screen, the bounding box of all monitors. The top and left edges
	''' are fixed first, so a window larger than the screen ends with its right and bottom edges on
	''' the screen edge. Example: a window at Left 1800, 400 wide, on a screen at left 0, 1920 wide,
	''' moves to 1520. An unset Width or Height is NaN, so that edge stays put.
	''' </summary>
	Public Sub EnsureWindowIsOnScreen(ByVal window As Window)

		Try
			If window.Top < SystemParameters.VirtualScreenTop Then
				window.Top = SystemParameters.VirtualScreenTop
			End If
			If window.Left < SystemParameters.VirtualScreenLeft Then
				window.Left = SystemParameters.VirtualScreenLeft
			End If
			If window.Left + window.Width > SystemParameters.VirtualScreenLeft + SystemParameters.VirtualScreenWidth Then
				window.Left = SystemParameters.VirtualScreenWidth + SystemParameters.VirtualScreenLeft - window.Width
			End If
			If window.Top + window.Height > SystemParameters.VirtualScreenTop + SystemParameters.VirtualScreenHeight Then
				window.Top = SystemParameters.VirtualScreenHeight + SystemParameters.VirtualScreenTop - window.Height
			End If
		Catch ex As Exception

		End Try
	End Sub

	''' <summary>
	'''  Fires CanExecuteChanged for all DelegateCommands, DelegateCommand(Of bool) on a ViewModel class so 
	'''  canExecutes that rely on state variables changed within the ViewModel will trigger canExecuteChanged 
	'''  event refreshing bound controls.
	''' </summary>
	''' <param name="owner">The ViewModel with these properties.</param>
	Friend Sub RaiseAllDelegateCommandCanExecutes(ByVal owner As Object)
		If owner Is Nothing Then Return

		Dim propertiesOfViewModelClass As IList(Of PropertyInfo) = New List(Of PropertyInfo)(owner.[GetType]().GetProperties())
		For Each propertyInfo As PropertyInfo In propertiesOfViewModelClass
			' Only properties whose declared type derives from DelegateCommandBase count. A
			' property typed as DelegateCommandBase itself or as ICommand is skipped.
			If propertyInfo.PropertyType.IsSubclassOf(GetType(DelegateCommandBase)) Then
				Dim command = DirectCast(propertyInfo.GetValue(owner, Nothing),
																					 DelegateCommandBase)
				If command IsNot Nothing Then
					Try
						' A DispatcherObject owner gets the event posted asynchronously to its own
						' thread. Any other owner raises it at once on the caller's thread, and a
						' direct failure there doesn't stop the remaining commands.
						If TypeOf owner Is DispatcherObject Then
							owner.Dispatcher.BeginInvoke(Sub()
															 command.RaiseCanExecuteChanged()
														 End Sub)
						Else
							command.RaiseCanExecuteChanged()
						End If
					Catch ex As Exception
					End Try
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' Clearing these style bits removes the minimize and maximize buttons. Before the window has a
	''' native handle, from SourceInitialized on, the handle is 0 and the call does nothing.
	''' </summary>
	Public Sub RemoveWindowControlBoxes(ByVal window As Window)
		Dim hWnd As IntPtr = New WindowInteropHelper(window).Handle
		If hWnd.ToInt32 = 0 Then Return
		' The Integer style widens to Long with its sign kept, and clearing bits keeps it in
		' Integer range, so CInt cannot overflow.
		Dim value As Long = NativeMethods.GetWindowLong(hWnd, GWL_STYLE)

		value = value And Not WS_MINIMIZEBOX
		value = value And Not WS_MAXIMIZEBOX

		NativeMethods.SetWindowLong(hWnd, GWL_STYLE, CInt(value))
	End Sub

	Public Sub DisableMinimizeButton(ByVal window As Window)
		Dim hWnd As IntPtr = New WindowInteropHelper(window).Handle
		If hWnd.ToInt32 = 0 Then Return
		Dim value As Long = NativeMethods.GetWindowLong(hWnd, GWL_STYLE)
		value = value And Not WS_MINIMIZEBOX
		NativeMethods.SetWindowLong(hWnd, GWL_STYLE, CInt(value))
	End Sub

	Public Sub DisableMaximizeButton(ByVal window As Window)
		Dim hWnd As IntPtr = New WindowInteropHelper(window).Handle
		If hWnd.ToInt32 = 0 Then Return
		Dim value As Long = NativeMethods.GetWindowLong(hWnd, GWL_STYLE)
		value = value And Not WS_MAXIMIZEBOX
		NativeMethods.SetWindowLong(hWnd, GWL_STYLE, CInt(value))
	End Sub

	''' <summary>
	''' A hidden top-most owner keeps each box above other windows. A call from another thread is
	''' marshalled synchronously to the application dispatcher, so the caller still gets the result.
	''' </summary>
	Public Class TopMostMessageBox
		Public Shared Function Show(
			 ByVal messageBoxText As String,
			 ByVal caption As String,
			 ByVal button As MessageBoxButton,
			 ByVal icon As MessageBoxImage) As MessageBoxResult
			If Application.Current Is Nothing Then
				Return MessageBox.Show(messageBoxText, caption, button, icon)
			End If
			If Application.Current.Dispatcher.CheckAccess() Then
				Return ShowOwned(Function(owner) MessageBox.Show(owner, messageBoxText, caption, button, icon))
			Else
				Return Application.Current.Dispatcher.Invoke(Function() ShowOwned(Function(owner) MessageBox.Show(owner, messageBoxText, caption, button, icon)))
			End If
		End Function

		Public Shared Function Show(
			 ByVal messageBoxText As String,
			 ByVal caption As String,
			 ByVal button As MessageBoxButton,
			 ByVal icon As MessageBoxImage,
			 ByVal defaultResult As MessageBoxResult) As MessageBoxResult
			' Unlike the four-argument overload, a missing Application still goes through
			' ShowOwned on the calling thread.
			If Application.Current Is Nothing OrElse Application.Current.Dispatcher.CheckAccess() Then
				Return ShowOwned(Function(owner) MessageBox.Show(owner, messageBoxText, caption, button, icon, defaultResult))
			Else
				Return Application.Current.Dispatcher.Invoke(Function() ShowOwned(Function(owner) MessageBox.Show(owner, messageBoxText, caption, button, icon, defaultResult)))
			End If
		End Function

		''' <summary>
		''' The box's owner is a hidden top-most window. It gets its handle first, as an owner without one
		''' leaves the box unowned and not on top, and is closed afterwards, which takes it out of the
		''' application's windows.
		''' </summary>
		Private Shared Function ShowOwned(show As Func(Of Window, MessageBoxResult)) As MessageBoxResult
			Dim owner As New Window With {.Topmost = True}
			Call New WindowInteropHelper(owner).EnsureHandle()
			Try
				Return show(owner)
			Finally
				owner.Close()
			End Try
		End Function
	End Class

	' Optional helper to make centering easier, e.g. when using app window over a main window.
	Friend Class WindowCenterer
		Implements IDisposable
		''' <summary>
		''' WithEvents hooks SizeChanged on whatever window this field holds, and assigning Nothing
		''' unhooks it.
		''' </summary>
		Private WithEvents _WindowToCenter As Window
		Private _ElementToCenterOver As FrameworkElement
		''' <summary>
		''' With neither an element nor an owner, the window is centred on the primary screen at its
		''' new size, and an unchanged size is skipped. Example: a 1920-wide screen and an 800-wide
		''' window give Left 560. Otherwise the window is centred over the element, or over the
		''' owner.
		''' </summary>
		Private Sub _WindowToCenter_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles _WindowToCenter.SizeChanged
			If _WindowToCenter Is Nothing Then Return
			With _WindowToCenter
				Dim element = _ElementToCenterOver
				If element Is Nothing Then element = .Owner
				If element Is Nothing Then
					If e.PreviousSize = e.NewSize Then
						Return
					End If
					Dim screenWidth As Double = SystemParameters.PrimaryScreenWidth
					Dim screenHeight As Double = SystemParameters.PrimaryScreenHeight
					'Center Control on Screen
					'systemParameters Class provides access to Windows system settings.
					.Left = Math.Max(0, (screenWidth - e.NewSize.Width) / 2)
					.Top = Math.Max(0, (screenHeight - e.NewSize.Height) / 2)

					Return
				End If
				CenterOverElement(_WindowToCenter, element)
			End With
		End Sub

		Private Sub New()
		End Sub

		''' <summary>
		''' Manual is set only when both are given and the element isn't the owner, so the Left and
		''' Top set by the handler are used.
		''' </summary>
		Friend Sub New(ByVal windowToCenter As Window, ByVal elementToCenterOver As FrameworkElement)
			_WindowToCenter = windowToCenter
			_ElementToCenterOver = elementToCenterOver
			If _WindowToCenter IsNot Nothing And _ElementToCenterOver IsNot Nothing Then
				If Not _WindowToCenter.Owner Is elementToCenterOver Then windowToCenter.WindowStartupLocation = WindowStartupLocation.Manual
			End If
		End Sub


#Region "IDisposable Support"
		Private disposedValue As Boolean ' To detect redundant calls

		' IDisposable
		Protected Overridable Sub Dispose(disposing As Boolean)
			If Not Me.disposedValue Then
				If disposing Then
					_WindowToCenter = Nothing
					_ElementToCenterOver = Nothing
				End If
			End If
			Me.disposedValue = True
		End Sub

		' This code added by Visual Basic to correctly implement the disposable pattern.
		Public Sub Dispose() Implements IDisposable.Dispose
			' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub
#End Region

	End Class

	Private Class NativeMethods
		<DllImport("user32.dll")> _
		Public Shared Function SetWindowLong(ByVal hWnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
		End Function

		<DllImport("user32.dll")> _
		Public Shared Function GetWindowLong(ByVal hWnd As IntPtr, ByVal nIndex As Integer) As Integer
		End Function
	End Class
End Module
