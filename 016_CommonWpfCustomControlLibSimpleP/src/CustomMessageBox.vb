Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Namespace Global.Common.WpfCustomControlLib

    ''' <summary>
    ''' Modal message box of the applications: message, caption, icon and the buttons of a
    ''' MessageBoxButton; Show returns the MessageBoxResult of the button pressed. Closing the
    ''' box without a button gives Cancel where there is one, else No, else OK.
    ''' </summary>
    Public Class CustomMessageBox
        Inherits Window

        ''' <summary>
        ''' Built once, when the type is first used. GlyphIcon freezes each image, so the same image
        ''' can be used by boxes shown on any thread.
        ''' </summary>
        Public Shared ReadOnly Property IconQuestion As ImageSource = GlyphIcon("?", Colors.RoyalBlue)
        Private Shared ReadOnly IconInformation As ImageSource = GlyphIcon("i", Colors.RoyalBlue)
        Private Shared ReadOnly IconWarning As ImageSource = GlyphIcon("!", Colors.Orange)
        Private Shared ReadOnly IconError As ImageSource = GlyphIcon("X", Colors.Firebrick)

        ''' <summary>Backgrounds for the box.</summary>
        Public NotInheritable Class LinearGradientBrushes
            Private Sub New()
            End Sub

            ''' <summary>
            ''' An angle of 90 gives a vertical gradient: the first colour at the top, the second at
            ''' the bottom.
            ''' </summary>
            Public Shared ReadOnly Property IXVIVANIppExport As LinearGradientBrush =
                New LinearGradientBrush(Color.FromRgb(&HE8, &HF1, &HFA), Color.FromRgb(&HB7, &HCF, &HE8), 90.0)
        End Class

        ''' <summary>
        ''' Set by Show before the buttons are added, to the answer given when the box closes
        ''' without a button press. AddButton compares against it to pick the cancel button, and a
        ''' Click overwrites it.
        ''' </summary>
        Private _result As MessageBoxResult

        ''' <summary>
        ''' Boxes can only be created through Show.
        ''' </summary>
        Private Sub New()
        End Sub

        Public Overloads Shared Function Show(message As String, caption As String, button As MessageBoxButton, icon As MessageBoxImage) As MessageBoxResult
            Return Show(Nothing, message, caption, button, icon)
        End Function

        Public Overloads Shared Function Show(owner As Window, message As String, caption As String, button As MessageBoxButton, icon As MessageBoxImage) As MessageBoxResult
            ' The short forms map the icon to a drawn glyph and use the default texts, no default
            ' button and a scale of 1.
            Return Show(message, caption, button, IconOf(icon), owner, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1.0)
        End Function

        ''' <summary>
        ''' The full form: Nothing for owner, brushes, button texts or default button keeps the
        ''' plain look; scale enlarges the whole box.
        ''' </summary>
        Public Overloads Shared Function Show(message As String, caption As String, button As MessageBoxButton, image As ImageSource,
                                              owner As Window, background As Brush, foreground As Brush,
                                              okText As String, cancelText As String, yesText As String, noText As String,
                                              defaultResult As MessageBoxResult?, scale As Double) As MessageBoxResult
            ' The box is a window, so it is shown on the thread of the application.
            Dim app = Application.Current
            ' Dispatcher.Invoke blocks the calling thread until the box has closed, then returns
            ' its result. Without a running Application there is no dispatcher to marshal to, so
            ' the box opens on the current thread.
            If app IsNot Nothing AndAlso Not app.Dispatcher.CheckAccess() Then
                Return app.Dispatcher.Invoke(Function() Show(message, caption, button, image, owner, background, foreground, okText, cancelText, yesText, noText, defaultResult, scale))
            End If

            ' ShowInTaskbar is decided from the owner that was passed in, before the fallback to
            ' MainWindow below. A call without an owner is therefore listed in the taskbar even if
            ' the main window becomes its owner. Longer messages wrap once the box reaches
            ' MaxWidth 640.
            Dim box As New CustomMessageBox With {
                .Title = caption,
                .SizeToContent = SizeToContent.WidthAndHeight,
                .ResizeMode = ResizeMode.NoResize,
                .ShowInTaskbar = owner Is Nothing OrElse Not owner.IsVisible,
                .MinWidth = 280,
                .MaxWidth = 640,
                .WindowStartupLocation = WindowStartupLocation.CenterScreen
            }
            If owner Is Nothing AndAlso app IsNot Nothing Then owner = app.MainWindow
            ' WPF refuses an owner that was never shown (the main window of a silent export).
            If owner IsNot Nothing AndAlso owner.IsVisible Then
                box.Owner = owner
                ' Only an owned box is centred on its owner. Otherwise the box keeps CenterScreen
                ' from the initializer.
                box.WindowStartupLocation = WindowStartupLocation.CenterOwner
            End If
            If background IsNot Nothing Then box.Background = background
            If foreground IsNot Nothing Then box.Foreground = foreground

            Dim buttons As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right, .Margin = New Thickness(0, 16, 0, 0)}
            ' Trace of YesNo without a default: Yes is added first and answers Enter, and No
            ' matches the preset _result and answers Esc. Closing the window or pressing Esc
            ' returns No.
            Select Case button
                Case MessageBoxButton.OK
                    box._result = MessageBoxResult.OK
                    box.AddButton(buttons, If(okText, "OK"), MessageBoxResult.OK, defaultResult)
                Case MessageBoxButton.OKCancel
                    box._result = MessageBoxResult.Cancel
                    box.AddButton(buttons, If(okText, "OK"), MessageBoxResult.OK, defaultResult)
                    box.AddButton(buttons, If(cancelText, "Cancel"), MessageBoxResult.Cancel, defaultResult)
                Case MessageBoxButton.YesNo
                    box._result = MessageBoxResult.No
                    box.AddButton(buttons, If(yesText, "Yes"), MessageBoxResult.Yes, defaultResult)
                    box.AddButton(buttons, If(noText, "No"), MessageBoxResult.No, defaultResult)
                ' Covers YesNoCancel and any other value of MessageBoxButton.
                Case Else
                    box._result = MessageBoxResult.Cancel
                    box.AddButton(buttons, If(yesText, "Yes"), MessageBoxResult.Yes, defaultResult)
                    box.AddButton(buttons, If(noText, "No"), MessageBoxResult.No, defaultResult)
                    box.AddButton(buttons, If(cancelText, "Cancel"), MessageBoxResult.Cancel, defaultResult)
            End Select

            ' The buttons have to be added before the message. A DockPanel lets its last child
            ' fill the remaining space, and that child must be the TextBlock.
            Dim body As New DockPanel With {.Margin = New Thickness(16)}
            DockPanel.SetDock(buttons, Dock.Bottom)
            body.Children.Add(buttons)
            If image IsNot Nothing Then
                Dim picture As New Image With {.Source = image, .Width = 32, .Height = 32, .VerticalAlignment = VerticalAlignment.Top, .Margin = New Thickness(0, 0, 12, 0)}
                DockPanel.SetDock(picture, Dock.Left)
                body.Children.Add(picture)
            End If
            body.Children.Add(New TextBlock With {.Text = message, .TextWrapping = TextWrapping.Wrap, .VerticalAlignment = VerticalAlignment.Center})
            ' A scale of 0 or less, or exactly 1, leaves the box unscaled. With 1.5 the body grows
            ' by 1.5 in both directions. A LayoutTransform is used so that SizeToContent measures
            ' the scaled size.
            If scale > 0 AndAlso scale <> 1.0 Then body.LayoutTransform = New ScaleTransform(scale, scale)
            box.Content = body

            ' Blocks until Close. _result then holds the answer of the pressed button, or else the
            ' preset one.
            box.ShowDialog()
            Return box._result
        End Function

        Private Sub AddButton(panel As StackPanel, text As String, result As MessageBoxResult, defaultResult As MessageBoxResult?)
            Dim b As New Button With {.Content = text, .MinWidth = 80, .Margin = New Thickness(8, 0, 0, 0)}
            ' Without a given default the first button answers Enter.
            b.IsDefault = If(defaultResult.HasValue, defaultResult.Value = result, panel.Children.Count = 0)
            ' This works only because _result is preset before AddButton is called. Esc therefore
            ' gives the same answer as closing the window.
            b.IsCancel = (result = _result)
            ' Each handler captures the result of its own button.
            AddHandler b.Click, Sub()
                                    _result = result
                                    Close()
                                End Sub
            panel.Children.Add(b)
        End Sub

        ''' <summary>The image at the given (pack) URI, or Nothing when it cannot be loaded.</summary>
        Public Shared Function TryCreatePackImage(uri As String) As ImageSource
            ' A malformed URI or an image that cannot be loaded both end in Nothing. Freeze makes
            ' the bitmap usable from any thread.
            Try
                Dim bitmap As New BitmapImage(New Uri(uri, UriKind.RelativeOrAbsolute))
                bitmap.Freeze()
                Return bitmap
            Catch
                Return Nothing
            End Try
        End Function

        Private Shared Function IconOf(icon As MessageBoxImage) As ImageSource
            ' MessageBoxImage.Hand and Stop have the same value as Error, and Asterisk and
            ' Exclamation the same values as Information and Warning, so they get the same glyphs.
            ' MessageBoxImage.None gives Nothing, and Show then leaves out the picture.
            Select Case icon
                Case MessageBoxImage.Question
                    Return IconQuestion
                Case MessageBoxImage.Information
                    Return IconInformation
                Case MessageBoxImage.Warning
                    Return IconWarning
                Case MessageBoxImage.Error
                    Return IconError
                Case Else
                    Return Nothing
            End Select
        End Function

        ''' <summary>A round icon of the given colour with a white sign in it.</summary>
        Private Shared Function GlyphIcon(sign As String, color As Color) As ImageSource
            ' Size 22 leaves a margin inside the 32-pixel circle. The pixels-per-dip value is
            ' fixed at 1.0.
            Dim text As New FormattedText(sign, CultureInfo.InvariantCulture, FlowDirection.LeftToRight,
                                          New Typeface(New FontFamily("Segoe UI"), FontStyles.Normal, FontWeights.Bold, FontStretches.Normal), 22, Brushes.White, 1.0)
            Dim drawing As New DrawingGroup()
            ' The centre (16,16) with radius 16 fills a 32 by 32 square, the size of the Image
            ' that Show makes for it.
            drawing.Children.Add(New GeometryDrawing(New SolidColorBrush(color), Nothing, New EllipseGeometry(New Point(16, 16), 16, 16)))
            ' BuildGeometry places the text box by its top-left corner, so the half width and half
            ' height are subtracted to centre it. For a width of 8, x becomes 12. The centring
            ' uses the line box, not the ink of the sign.
            drawing.Children.Add(New GeometryDrawing(Brushes.White, Nothing, text.BuildGeometry(New Point(16 - text.Width / 2, 16 - text.Height / 2))))
            Dim image As New DrawingImage(drawing)
            image.Freeze()
            Return image
        End Function
    End Class

End Namespace
