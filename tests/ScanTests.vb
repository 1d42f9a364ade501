''' <summary>
''' Drives the real Scan dialog with the stand-ins joined as the example joins them: controls are
''' found by their captions and clicked with PerformClick. Each test has its own source folder.
''' </summary>
Public Class ScanTests

    ''' <summary>
    ''' Each ScanTests instance gets its own random temporary folder. Program makes one instance per
    ''' test and calls Chiudi in its Finally block, so every test starts with an empty source
    ''' folder.
    ''' </summary>
    Private ReadOnly sCartella As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private frmScan As Scanner.Scan

    Public Sub New()
        Directory.CreateDirectory(sCartella)
        Environment.SetEnvironmentVariable("TWAIN_SOURCE", sCartella)
    End Sub

#Region "Lavori"

    Public Sub Apri_MostraDidascalieEImpaginazione()
        Apri()
        ' The factors come from the same ConfigurazioniSoftware instance that Apri hands to the
        ' dialog, so the expected positions scale with the real screen. On a 2048 pixel wide
        ' screen the width factor is 2, and Scansiona is expected at x = 20.
        Dim dFattoreW As Double = frmScan.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Dim dFattoreH As Double = frmScan.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        Dim btnScan As Button = Pulsante("Scansiona"), btnSorgente As Button = Pulsante("Sorgente")
        Dim btnOK As Button = Pulsante("OK"), btnAnnulla As Button = Pulsante("Annulla")
        Dim lblFileName As Label = frmScan.Controls.OfType(Of Label).Single(Function(l) l.Text = "Nome file")

        Verifica("Scansione", frmScan.Text, "titolo")
        Verifica("documento", Casella.Text, "FileName nella casella")
        Verifica(New Point(CInt(10 * dFattoreW), CInt(5 * dFattoreH)), btnScan.Location, "Scansiona in alto a sinistra")
        Verifica(btnScan.Top, btnSorgente.Top, "Sorgente sulla riga di Scansiona")
        Verifica(Anteprima.Right, btnSorgente.Right, "Sorgente allineato all'anteprima")
        ' Both sides use the width factor, so the preview is expected to be square even when the
        ' height factor differs.
        Verifica(New Size(CInt(400 * dFattoreW), CInt(400 * dFattoreW)), Anteprima.Size, "anteprima quadrata")
        Verifica(True, lblFileName.Top > Anteprima.Bottom AndAlso lblFileName.Top = Casella.Top, "etichetta e casella sotto l'anteprima")
        Verifica(True, Casella.Left > lblFileName.Right AndAlso Casella.Right = Anteprima.Right, "casella fino al bordo dell'anteprima")
        Verifica(True, btnAnnulla.Top > Casella.Bottom AndAlso btnAnnulla.Right = Anteprima.Right, "Annulla sotto, allineato all'anteprima")
        Verifica(True, btnOK.Top = btnAnnulla.Top AndAlso btnOK.Right < btnAnnulla.Left, "OK a sinistra di Annulla")
        Verifica(True, frmScan.ClientRectangle.Contains(btnAnnulla.Bounds), "form attorno ad Annulla")
        Dim area As Rectangle = Screen.FromControl(frmScan).WorkingArea
        ' The expected left edge is the work area's left plus half the spare width, using integer
        ' division. The 1 pixel tolerance absorbs rounding.
        Verifica(True, Math.Abs(frmScan.Left - area.Left - (area.Width - frmScan.Width) \ 2) <= 1, "form centrato")
    End Sub

    Public Sub SelezionaSorgente_ScansioneLeggeLaCartellaScelta()
        Pagina("a.png", 10, 20)
        Dim sAltra As String = Path.Combine(sCartella, "altra")
        Directory.CreateDirectory(sAltra)
        Pagina(Path.Combine("altra", "b.png"), 30, 40)
        Apri()

        ' The folder dialog is modal: a timer picks the other folder in it and confirms.
        Dim tmrDialogo As New Timer With {.Interval = 300}
        ' The folder dialog is modal, and its message loop still runs this timer's Tick on the
        ' same thread. The handler stops the timer first so it fires only once.
        AddHandler tmrDialogo.Tick, Sub()
                                        tmrDialogo.Stop()
                                        ' The folder dialog opens after frmScan, so the test takes
                                        ' it to be the last open form.
                                        Dim dlgCartella As Form = Application.OpenForms.Cast(Of Form).Last()
                                        Dim tvCartelle As TreeView = dlgCartella.Controls.OfType(Of TreeView).Single()
                                        tvCartelle.SelectedNode = NodoCartella(tvCartelle.Nodes, sAltra)
                                        dlgCartella.Controls.OfType(Of Button).Single(Function(b) b.Text = "OK").PerformClick()
                                    End Sub
        tmrDialogo.Start()
        Pulsante("Sorgente").PerformClick()
        ' Directory.GetFiles does not recurse, so the starting folder yields only a.png (10 x 20).
        ' Getting 30 x 40 proves that the scan read "altra", which held b.png.
        Pulsante("Scansiona").PerformClick()

        ' With ?., a scan that brings no image gives Nothing, and Verifica reports it as a
        ' mismatch instead of throwing NullReferenceException.
        Verifica(New Size(30, 40), frmScan.ScannedImage?.Size, "pagina della cartella scelta")
    End Sub

    Public Sub Scansiona_MostraEConservaLUltimaPagina()
        Pagina("1.png", 10, 20)
        Pagina("2.png", 30, 40)
        Apri()
        Pulsante("Scansiona").PerformClick()

        Verifica(New Size(30, 40), frmScan.ScannedImage?.Size, "ultima pagina")
        Verifica(True, Anteprima.Image Is frmScan.ScannedImage, "anteprima")
    End Sub

    Public Sub OK_CopiaIlNomeDigitatoFinoA30Caratteri()
        Apri()
        Casella.Clear()
        ' Clear removes the preset "documento" first. The typed name has 33 characters and the
        ' expected name keeps the first 30, through "numero-0".
        Digita("fattura-2026-dicembre-numero-0042")
        Pulsante("OK").PerformClick()

        Verifica("fattura-2026-dicembre-numero-0", frmScan.FileName, "FileName")
        Verifica(True, frmScan.bSeleziona, "bSeleziona")
        Verifica(True, frmScan.IsDisposed, "chiuso")
    End Sub

    Public Sub Annulla_LasciaFileNameEbSeleziona()
        Apri()
        ' There is no Clear here, so the text becomes "documento-bis". The test expects Annulla to
        ' leave FileName at the value the caller set.
        Digita("-bis")
        Pulsante("Annulla").PerformClick()

        Verifica("documento", frmScan.FileName, "FileName")
        Verifica(False, frmScan.bSeleziona, "bSeleziona")
        Verifica(True, frmScan.IsDisposed, "chiuso")
    End Sub

#End Region

#Region "Regole"

    Public Sub Scansiona_TrasferimentoSenzaImmagineNonCambiaNulla()
        Pagina("1.png", 10, 20)
        File.WriteAllText(Path.Combine(sCartella, "2.txt"), "non è un'immagine")
        Apri()
        Pulsante("Scansiona").PerformClick()

        Verifica(New Size(10, 20), frmScan.ScannedImage?.Size, "pagina precedente")
        Verifica(True, Anteprima.Image Is frmScan.ScannedImage, "anteprima")
    End Sub

#End Region

#Region "Metodi"

    Private Sub Apri()
        frmScan = New Scanner.Scan
        With frmScan
            .ConfigurazioniSoftware = New Configurazioni.ConfigurazioniSoftware
            .TextForm = "Scansione"
            .TextScan = "Scansiona"
            .TextSource = "Sorgente"
            .FileNameLabel = "Nome file"
            .TextOK = "OK"
            .TextAnnulla = "Annulla"
            .FileName = "documento"
            ' Show returns at once, unlike the example's ShowDialog, so the test can keep driving
            ' the open form.
            .Show()
        End With
    End Sub

    Friend Sub Chiudi()
        ' The ?. covers a test that failed before Apri. The recursive delete also removes page
        ' files and the "altra" subfolder.
        frmScan?.Dispose()
        Directory.Delete(sCartella, True)
    End Sub

    Private Function Pulsante(ByVal sTesto As String) As Button
        ' Single throws when no button, or more than one button, has the caption, so a wrong
        ' caption fails the test.
        Return frmScan.Controls.OfType(Of Button).Single(Function(b) b.Text = sTesto)
    End Function

    Private ReadOnly Property Casella As TextBox
        Get
            Return frmScan.Controls.OfType(Of TextBox).Single()
        End Get
    End Property

    Private ReadOnly Property Anteprima As PictureBox
        Get
            Return frmScan.Controls.OfType(Of PictureBox).Single()
        End Get
    End Property

    Private Sub Pagina(ByVal sNome As String, ByVal nLarghezza As Integer, ByVal nAltezza As Integer)
        Using bmpPagina As New Bitmap(nLarghezza, nAltezza)
            bmpPagina.Save(Path.Combine(sCartella, sNome), Imaging.ImageFormat.Png)
        End Using
    End Sub

    ''' <summary>
    ''' Types as the keyboard does: one WM_CHAR message a character to the text box's window procedure.
    ''' </summary>
    Private Sub Digita(ByVal sTesto As String)
        Dim wndProc As MethodInfo = GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance)
        For Each carattere As Char In sTesto
            ' WndProc is protected, so reflection is the only way to call it from here. Reading
            ' Casella.Handle creates the window if it doesn't exist yet.
            wndProc.Invoke(Casella, {Message.Create(Casella.Handle, &H102, New IntPtr(AscW(carattere)), IntPtr.Zero)})
        Next
    End Sub

    ''' <summary>
    ''' Finds a folder's node in the folder dialog's tree, expanding the nodes on its way; the nodes' Tag
    ''' holds their path, or a name ending in "://" for the roots.
    ''' </summary>
    Private Function NodoCartella(ByVal nodi As TreeNodeCollection, ByVal sPercorso As String) As TreeNode
        For Each nodo As TreeNode In nodi
            Dim sNodo As String = CStr(nodo.Tag)
            If sNodo = sPercorso Then Return nodo
            ' Roots are always expanded. Other nodes are expanded only when they are an ancestor
            ' of the target, and the added "/" stops a node ending in "alt" from matching "altra".
            ' Expand runs before the recursion so the children are filled in first.
            If sNodo.EndsWith("://") OrElse sPercorso.StartsWith(sNodo.TrimEnd("/"c) & "/") Then
                nodo.Expand()
                Dim trovato As TreeNode = NodoCartella(nodo.Nodes, sPercorso)
                If trovato IsNot Nothing Then Return trovato
            End If
        Next
        Return Nothing
    End Function

    Private Shared Sub Verifica(ByVal atteso As Object, ByVal ottenuto As Object, ByVal sCosa As String)
        ' The shared Equals accepts Nothing on either side, and Convert.ToString prints Nothing as
        ' an empty string in the message.
        If Not Equals(atteso, ottenuto) Then Throw New Exception(sCosa & ": atteso " & Convert.ToString(atteso) & ", ottenuto " & Convert.ToString(ottenuto))
    End Sub

#End Region

End Class
