' Stand-in for Configurazioni, the host application's own library of standard controls, which is not
' to be had here. It holds only what src/Scan.vb calls, written from those calls.
Namespace Configurazioni

#Region "Oggetti Standard"

    ''' <summary>
    ''' Standard button: it keeps AutoSize on until the caller turns it off, and only then does
    ''' ConfigurazioneStandardOggetti leave its width alone.
    ''' </summary>
    Public Class MyButton
        Inherits Button

        Public Sub New()
            AutoSize = True
        End Sub
    End Class

    ''' <summary>
    ''' Standard label, sized to its text, so callers can read its Width for the layout.
    ''' </summary>
    Public Class MyLabel
        Inherits Label

        Public Sub New()
            AutoSize = True
        End Sub
    End Class

    Public Class MyTextBox
        Inherits TextBox

        ''' <summary>
        ''' Limits the text the user can type to a number of characters.
        ''' </summary>
        Public Sub Definisci_MaxLenght(ByVal nCaratteri As Integer)
            MaxLength = nCaratteri
        End Sub
    End Class

    Public Class MyObjDefinition
        Public Class WidthStd
            ''' <summary>
            ''' Standard button width: 75 pixels on the 1024 pixel wide reference screen, scaled to
            ''' the real one.
            ''' </summary>
            Public Shared ReadOnly Button As Integer = CInt(75 * New ConfigurazioniSoftware.ScreenConstants().Width_FattoreMoltiplicativo)
        End Class
    End Class

#End Region

    Public Class ConfigurazioniSoftware

        Public ReadOnly Constants As New SoftwareConstants

        Public Class SoftwareConstants
            Public ReadOnly Screen As New ScreenConstants
        End Class

        ''' <summary>
        ''' Scale factors of the real screen against the 1024 x 768 reference the layouts are drawn for.
        ''' </summary>
        Public Class ScreenConstants
            Public ReadOnly Width_FattoreMoltiplicativo As Double = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width / 1024
            Public ReadOnly Height_FattoreMoltiplicativo As Double = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height / 768
        End Class

        ''' <summary>
        ''' Gives the form the standard dialog look: fixed border, no maximise or minimise box.
        ''' </summary>
        Public Sub DefinizioneObjStd(ByVal form As Form, ByVal sNome As String)
            With form
                .FormBorderStyle = FormBorderStyle.FixedDialog
                .MaximizeBox = False
                .MinimizeBox = False
            End With
        End Sub

        ''' <summary>
        ''' Gives every MyButton of the form that still has AutoSize on the standard width.
        ''' </summary>
        Public Sub ConfigurazioneStandardOggetti(ByVal form As Form, ByVal oggetti As Object)
            For Each oggetto As Control In form.Controls
                If TypeOf oggetto Is MyButton AndAlso oggetto.AutoSize Then
                    oggetto.Width = MyObjDefinition.WidthStd.Button
                End If
            Next
        End Sub

    End Class

End Namespace
