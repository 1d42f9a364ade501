Imports System.Windows.Forms
Imports System.Drawing
Public Class Scan

    Inherits Form

#Region "Variabili e Oggetti"

    ''' <summary>
    ''' Caller must assign this before the form loads, because Form_Load and ConfiguraOggetti
    ''' dereference it for standard setup and for the screen scale factors used in every position
    ''' and size.
    ''' </summary>
    Public ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware

#Region "Definizione Oggetti"

    Private ReadOnly picScan As New PictureBox
    Private WithEvents btnSelezionaSorgente As New Configurazioni.MyButton
    Private WithEvents btnScan As New Configurazioni.MyButton

    Private ReadOnly objScanSettings As New TwainDotNet.ScanSettings
    ''' <summary>
    ''' The TWAIN object is built with a window message hook tied to this form, so scanning depends
    ''' on this form's window; its TransferImage handler is attached in Form_Load, not here.
    ''' </summary>
    Private objScan As New TwainDotNet.Twain(New TwainDotNet.WinFroms.WinFormsWindowMessageHook(Me))
    Private ReadOnly lblFileName As New Configurazioni.MyLabel
    Private ReadOnly txtFileName As New Configurazioni.MyTextBox

#End Region

#Region "Proprietà"
    Public Property TextForm As String
        Get
            Return _TextForm
        End Get
        Set(ByVal value As String)
            _TextForm = value
        End Set
    End Property
    Private _TextForm As String

    Public Property TextOK As String
        Get
            Return _TextOK
        End Get
        Set(ByVal value As String)
            _TextOK = value
        End Set
    End Property
    Private _TextOK As String

    Public Property TextAnnulla As String
        Get
            Return _TextAnnulla
        End Get
        Set(ByVal value As String)
            _TextAnnulla = value
        End Set
    End Property
    Private _TextAnnulla As String

    Public Property TextSource As String
        Get
            Return _TextSource
        End Get
        Set(ByVal value As String)
            _TextSource = value
        End Set
    End Property
    Private _TextSource As String

    Public Property TextScan As String
        Get
            Return _TextScan
        End Get
        Set(ByVal value As String)
            _TextScan = value
        End Set
    End Property
    Private _TextScan As String

    Public Property FileNameLabel As String
        Get
            Return _FileNameLabel
        End Get
        Set(ByVal value As String)
            _FileNameLabel = value
        End Set
    End Property
    Private _FileNameLabel As String

    ''' <summary>
    ''' Works both ways: its value prefills the text box on load, and btnOK_Click overwrites it with
    ''' the typed text.
    ''' </summary>
    Public Property FileName As String
        Get
            Return _FileName
        End Get
        Set(ByVal value As String)
            _FileName = value
        End Set
    End Property
    Private _FileName As String

    ''' <summary>
    ''' Set on every non-null transfer whether or not the user later confirms, and it is the same
    ''' Bitmap shown in picScan, so read it only when bSeleziona is True.
    ''' </summary>
    Public Property ScannedImage As Bitmap
        Get
            Return _ScannedImage
        End Get
        Set(ByVal value As Bitmap)
            _ScannedImage = value
        End Set
    End Property
    Private _ScannedImage As Bitmap

#End Region

#Region "MyEvent"
    Private ReadOnly btnOK As New Configurazioni.MyButton
    Private ReadOnly btnAnnulla As New Configurazioni.MyButton
#End Region

    ''' <summary>
    ''' Becomes True only in btnOK_Click; Cancel or closing the window any other way leaves it
    ''' False.
    ''' </summary>
    Public bSeleziona As Boolean = False

#End Region

#Region "Eventi"

    ''' <summary>
    ''' Controls are created, filled from the caption properties and added while the form is hidden,
    ''' then positioned in one pass and shown, so the caller must set the Text properties before
    ''' showing the form.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' These buttons are not declared WithEvents, so their Click handlers are wired by hand
        ' here.
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
        AddHandler btnOK.Click, AddressOf btnOK_Click

        AddHandler objScan.TransferImage, AddressOf objScan_TransferImage

        Visible = False

        ConfigurazioniSoftware.DefinizioneObjStd(Me, "")

        With Me
            .Text = TextForm
        End With

        With btnScan
            .Text = TextScan
            ' Twice the standard button width; btnSelezionaSorgente copies this width so both
            ' buttons match.
            .Width = Configurazioni.MyObjDefinition.WidthStd.Button * 2
            .AutoSize = False
            .Top = CInt(5 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
            .Left = CInt(10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        End With
        Me.Controls.Add(btnScan)

        With btnSelezionaSorgente
            .Text = TextSource

            .Width = btnScan.Width
            .AutoSize = False

            ' Shares the scan button's row; its Left is set later in ConfiguraOggetti once
            ' picScan's right edge is known.
            .Top = btnScan.Top
        End With
        Me.Controls.Add(btnSelezionaSorgente)

        With picScan
            ' Square preview scaled by screen width, e.g. a factor of 1.5 gives 600 by 600 pixels,
            ' with Zoom keeping the page's proportions.
            .Width = CInt(400 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
            .Height = .Width
            .SizeMode = PictureBoxSizeMode.Zoom
            .BorderStyle = BorderStyle.Fixed3D
        End With
        Me.Controls.Add(picScan)

        With lblFileName
            .Text = FileNameLabel
        End With
        Me.Controls.Add(lblFileName)

        With txtFileName
            .Text = FileName
            .Definisci_MaxLenght(30)
        End With
        Me.Controls.Add(txtFileName)

        With btnOK
            .Text = TextOK
        End With
        Me.Controls.Add(btnOK)

        With btnAnnulla
            .Text = TextAnnulla
        End With
        Me.Controls.Add(btnAnnulla)

        ' Runs only after every control is added, because the layout reads the controls' sizes and
        ' positions.
        ConfiguraOggetti()

        Visible = True
    End Sub

#End Region

#Region "Metodi"

    ''' <summary>
    ''' Lays the dialog out top to bottom, aligning the right edges of the source button, text box
    ''' and Cancel button with picScan's right edge, then sizes the form to fit and centers it.
    ''' </summary>
    Private Sub ConfiguraOggetti()

        ' Standard configuration goes first so the positions computed below are the last ones
        ' applied.
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        With picScan
            .Top = btnSelezionaSorgente.Top + btnSelezionaSorgente.Height + CInt(10 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
            .Left = btnScan.Left
        End With

        ' Right-aligns to the preview, e.g. picScan Left 10 and Width 400 with a button width of
        ' 150 gives Left 260.
        btnSelezionaSorgente.Left = picScan.Left + picScan.Width - btnSelezionaSorgente.Width

        With lblFileName
            .Top = CInt(picScan.Top + picScan.Height + 10 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
            .Left = picScan.Left
        End With

        With txtFileName
            .Top = lblFileName.Top
            .Left = lblFileName.Left + lblFileName.Width + CInt(20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
            ' Stretches the text box from after the label to the preview's right edge.
            .Width = picScan.Left + picScan.Width - .Left
        End With

        With btnAnnulla
            .Top = txtFileName.Top + txtFileName.Height + CInt(20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
            .Left = picScan.Left + picScan.Width - .Width
        End With

        With btnOK
            .Top = btnAnnulla.Top
            ' OK sits to the left of Cancel, separated by a scaled 30 pixel gap.
            .Left = btnAnnulla.Left - .Width - CInt(30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        End With

        ' Form size comes from Cancel's bottom-right corner plus scaled margins of 20 across and
        ' 45 down.
        Me.Width = btnAnnulla.Left + btnAnnulla.Width + CInt(20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + CInt(45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

        Me.CenterToScreen()
    End Sub

#Region "Click Oggeti Simili"

    Private Sub btnSelezionaSorgente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelezionaSorgente.Click
        objScan.SelectSource()
    End Sub

    Private Sub btnScan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnScan.Click
        ' Scanning uses the default settings object; results arrive asynchronously through
        ' objScan_TransferImage.
        objScan.StartScanning(objScanSettings)
    End Sub

    Private Sub objScan_TransferImage(ByVal sender As Object, ByVal args As TwainDotNet.TransferImageEventArgs)
        ' A transfer without an image is ignored, so the previous preview and ScannedImage remain.
        ' The replaced preview is released, unless it is this same image or the one a confirmed
        ' earlier showing of the dialog handed to the caller.
        If args.Image IsNot Nothing Then
            Dim imgPrecedente As Image = picScan.Image
            picScan.Image = args.Image
            ScannedImage = args.Image
            If imgPrecedente IsNot Nothing AndAlso imgPrecedente IsNot args.Image AndAlso Not bSeleziona Then imgPrecedente.Dispose()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Closes without touching FileName or bSeleziona.
    ''' </summary>
    Private Sub btnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The typed name is copied back only on confirm, before the flag is set and the form
        ' closes.
        FileName = txtFileName.Text
        bSeleziona = True
        Close()
    End Sub

#End Region

End Class
