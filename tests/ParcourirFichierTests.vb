''' <summary>
''' Checks the file browser opened from the scheduler's file pane. xUnit builds a new instance for
''' each test, so every test gets its own host, a rebuilt Reports folder, an emptied params database
''' and a browser opened over a file pane whose tFic field holds old.rpt. Tests drive the folder
''' grid gDosList and the file grid gFicList through Run. They then read back tFic, the printed
''' grids and the saved window settings.
''' </summary>
Public Class ParcourirFichierTests

    Private ReadOnly oApp As SAPbouiCOM.Application = Join()

    ''' <summary>The report root of App.config: a.rpt, x.txt, A\B\b.rpt, an empty A\B2 and C\c.rpt.</summary>
    Public Sub New()
        ' The folder is deleted recursively first so that files left by an earlier run can't show
        ' up in the grids.
        If Directory.Exists("Reports") Then Directory.Delete("Reports", True)
        For Each sFolder As String In {"Reports/A/B", "Reports/A/B2", "Reports/C"}
            Directory.CreateDirectory(sFolder)
        Next
        For Each sFile As String In {"Reports/a.rpt", "Reports/x.txt", "Reports/A/B/b.rpt", "Reports/C/c.rpt"}
            File.WriteAllText(sFile, "")
        Next
        SetData()
        ' The order matters: bFileNew shows the file pane, old.rpt is the value an open without a
        ' chosen file must keep, and bParFic opens frmParcourirFichier.
        Run(oApp, "menu OPT1_PCRB", "press OPT1_PCRB bFileNew", "type OPT1_PCRB tFic old.rpt", "press OPT1_PCRB bParFic")
    End Sub

    Private Function Files() As String
        ' Skips the printed form up to the line naming gFicList and keeps the following "    row"
        ' lines, trimmed and joined by commas. One file gives "row 0 level 1: b.rpt".
        Return String.Join(",", Run(oApp, "show frmParcourirFichier").Split({vbLf}, StringSplitOptions.None).SkipWhile(Function(l) Not l.Contains("gFicList")).Skip(1).TakeWhile(Function(l) l.StartsWith("    row")).Select(Function(l) l.Trim()))
    End Function

    <Fact>
    Public Sub FileChosenInAFolderIsWrittenBelowTheRootAndTheSettingsSaved()
        Dim sSettings As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "B1CrystalBoxAddon", "frmParcourirFichier.settings")
        ' Removing the file first means the later read sees only what closing this browser wrote.
        If File.Exists(sSettings) Then File.Delete(sSettings)

        Assert.Contains("row 3 level 1 collapsed: C", Run(oApp, "show frmParcourirFichier"))
        ' Clicking row 1 is expected to list only b.rpt, whose path comes back as A\B\b.rpt.
        Run(oApp, "click frmParcourirFichier gDosList 1")
        Assert.Equal("row 0 level 1: b.rpt", Files())

        ' The resize comes before Ouvrir so that the settings saved on close hold 800 by 500.
        Run(oApp, "resize frmParcourirFichier 800 500", "click frmParcourirFichier gFicList 0", "press frmParcourirFichier bOuvrir")
        Assert.Equal("A\B\b.rpt", Item(oApp, "OPT1_PCRB", "tFic").Specific.Value)
        Assert.Throws(Of KeyNotFoundException)(Function() oApp.Forms.Item("frmParcourirFichier"))
        Assert.Equal({"Left=150", "Top=100", "Width=800", "Height=500"}, File.ReadAllLines(sSettings))
    End Sub

    <Fact>
    Public Sub OnlyFoldersWithSubfoldersExpand()
        ' C holds only c.rpt and no subfolder, so expanding it is expected to leave it collapsed.
        Run(oApp, "expand frmParcourirFichier gDosList 3", "expand frmParcourirFichier gDosList 0")
        Dim sOut As String = Run(oApp, "show frmParcourirFichier")

        Assert.Contains("row 3 level 1 collapsed: C", sOut)
        Assert.Contains("row 0 level 1 collapsed: A", sOut)
    End Sub

    <Fact>
    Public Sub RootShowsItsFilesAndOpenWithoutAFileKeepsTheField()
        ' With the root shown again, a.rpt is the only row, so x.txt is not listed.
        Run(oApp, "click frmParcourirFichier gDosList 1", "press frmParcourirFichier bRootDos")
        Assert.Equal("row 0 level 1: a.rpt", Files())

        ' No file row was clicked, so tFic is expected to keep old.rpt.
        Run(oApp, "press frmParcourirFichier bOuvrir")
        Assert.Equal("old.rpt", Item(oApp, "OPT1_PCRB", "tFic").Specific.Value)

        ' bParFic reopens the browser, because Ouvrir closes it.
        Run(oApp, "press OPT1_PCRB bParFic", "click frmParcourirFichier gFicList 0", "press frmParcourirFichier bOuvrir")
        Assert.Equal("a.rpt", Item(oApp, "OPT1_PCRB", "tFic").Specific.Value)
    End Sub

End Class
