' Stand-in for TwainDotNet, the scanner library over Windows' TWAIN, and for the device behind it,
' neither of which runs here. It holds only what src/Scan.vb calls. The device is a folder of page
' image files: the one named by the environment variable TWAIN_SOURCE, or the one chosen with
' SelectSource.
Namespace TwainDotNet

    Public Class ScanSettings
    End Class

    Public Class TransferImageEventArgs
        Inherits EventArgs

        Public Sub New(ByVal immagine As Bitmap)
            Image = immagine
        End Sub

        ''' <summary>
        ''' The page transferred, or Nothing when the transfer brought no image.
        ''' </summary>
        Public ReadOnly Property Image As Bitmap
    End Class

    Public Class Twain

        Private ReadOnly objHook As WinFroms.WinFormsWindowMessageHook
        Private sCartellaSorgente As String = Environment.GetEnvironmentVariable("TWAIN_SOURCE")

        Public Event TransferImage As EventHandler(Of TransferImageEventArgs)

        Public Sub New(ByVal messageHook As WinFroms.WinFormsWindowMessageHook)
            objHook = messageHook
        End Sub

        ''' <summary>
        ''' Lets the user choose the source folder in a folder dialog over the hook's form; cancelling
        ''' keeps the previous one.
        ''' </summary>
        Public Sub SelectSource()
            Using dlgCartella As New FolderBrowserDialog
                dlgCartella.SelectedPath = sCartellaSorgente
                If dlgCartella.ShowDialog(objHook.Form) = DialogResult.OK Then
                    sCartellaSorgente = dlgCartella.SelectedPath
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Transfers every file of the source folder in name order, each as a new Bitmap, or with no
        ''' image when the file is not a readable image. No source folder means no pages.
        ''' </summary>
        Public Sub StartScanning(ByVal settings As ScanSettings)
            If String.IsNullOrEmpty(sCartellaSorgente) Then Return
            Dim pagine As String() = Directory.GetFiles(sCartellaSorgente)
            Array.Sort(pagine, StringComparer.Ordinal)
            For Each pagina As String In pagine
                Dim immagine As Bitmap = Nothing
                Try
                    Using letta As Image = Image.FromFile(pagina)
                        immagine = New Bitmap(letta)
                    End Using
                Catch ex As OutOfMemoryException
                    ' GDI+ reports a file that is not an image this way.
                End Try
                RaiseEvent TransferImage(Me, New TransferImageEventArgs(immagine))
            Next
        End Sub

    End Class

    Namespace WinFroms

        ''' <summary>
        ''' Ties the scanner to a form's window; here it only keeps the form, which dialogs use as owner.
        ''' </summary>
        Public Class WinFormsWindowMessageHook

            Public Sub New(ByVal window As Form)
                Form = window
            End Sub

            Public ReadOnly Property Form As Form
        End Class

    End Namespace

End Namespace
