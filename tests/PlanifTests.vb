''' <summary>
''' Checks the scheduler form OPT1_PCRB on a host seeded with three tasks, one schedule, two report
''' files and two exports, with the form opened by its menu in the constructor. The tests cover the
''' tree view's rows and the pane each click shows, the New and Find buttons, and the schedule
''' fields switched by execution mode and repeat mode. They also cover the checks on save, the
''' layout after a resize, and the export picker that fills the gSeq sequence grid. Planif and Seq
''' read items from the live form, so each assertion sees the current state.
''' </summary>
Public Class PlanifTests

    Private ReadOnly oApp As SAPbouiCOM.Application = Join()

    Public Sub New()
        ' T1 Ventes has schedule P1 and file F1 with exports E1 and E2. T2 Achats has file F2 with
        ' no export. T3 Vide has nothing, so it covers the empty task in the tree test.
        SetData("INSERT INTO ""CRTasks"" VALUES ('T1', 'Ventes'), ('T2', 'Achats'), ('T3', 'Vide')",
                "INSERT INTO ""CRPlanifs"" VALUES ('P1', 'T1', 'Chaque matin')",
                "INSERT INTO ""CRFiles"" VALUES ('F1', 'T1', 'ventes.rpt'), ('F2', 'T2', 'achats.rpt')",
                "INSERT INTO ""CRExports"" VALUES ('E1', 'F1', 'Ventes PDF'), ('E2', 'F1', 'Ventes Excel')")
        Run(oApp, "menu OPT1_PCRB")
    End Sub

    Private Function Planif(ByVal pItemUID As String) As SAPbouiCOM.Item
        Return Item(oApp, "OPT1_PCRB", pItemUID)
    End Function

    ''' <summary>
    ''' The DataTable is fetched again on each call, after whatever the last Run changed.
    ''' </summary>
    Private Function Seq() As SAPbouiCOM.DataTable
        Return CType(Planif("gSeq").Specific, SAPbouiCOM.Grid).DataTable
    End Function

    <Fact>
    Public Sub TreeHidesPlanifLeavesFilesWithoutExportAndEmptyTasks()
        Dim sOut As String = Run(oApp, "show OPT1_PCRB")

        ' Rows follow the seed. achats.rpt has no export and stays collapsed, the P1 leaf at row 7
        ' is hidden, ventes.rpt at row 9 has its exports at level 4, and the empty task Vide ends
        ' the tree at row 12. Leaf rows print their cells separated by " | ".
        Assert.Contains("row 2 level 3 collapsed: achats.rpt", sOut)
        Assert.Contains("row 6 level 3 collapsed: Chaque matin", sOut)
        Assert.Contains("row 7 level 4 hidden: Ventes | 1 | Chaque matin |  | P1 | ", sOut)
        Assert.Contains("row 9 level 3: ventes.rpt", sOut)
        Assert.Contains("row 10 level 4: Ventes | 2 | ventes.rpt | Ventes Excel |  | E2", sOut)
        Assert.Contains("row 12 level 1 collapsed: Vide", sOut)
    End Sub

    <Fact>
    Public Sub TreeClickShowsTheElementsPane()
        ' Each case holds a tree row, the expected PaneLevel and the expected lTitle caption.
        ' Level-4 rows, the hidden row 7 included, all give the Export pane.
        For Each oCase In {({4, 1, "Tâche"}), ({6, 2, "Planification"}), ({9, 3, "Fichier"}), ({11, 4, "Export"}), ({7, 4, "Export"}), ({5, 4, "Export"})}
            Run(oApp, "click OPT1_PCRB gTreeView " & oCase(0))
            Assert.Equal(oCase(1), oApp.Forms.Item("OPT1_PCRB").PaneLevel)
            Assert.Equal(oCase(2), Planif("lTitle").Specific.Caption)
        Next
        ' After existing elements are clicked, bDup is expected enabled, whereas every New button
        ' below disables it.
        Assert.True(Planif("bDup").Enabled)
    End Sub

    <Fact>
    Public Sub NewButtonsShowAnEmptyPane()
        For Each oCase In {({"bNewTask", 1}), ({"bPlanifNew", 2}), ({"bFileNew", 3}), ({"bExportNew", 4})}
            Run(oApp, "press OPT1_PCRB " & oCase(0))
            Assert.Equal(oCase(1), oApp.Forms.Item("OPT1_PCRB").PaneLevel)
            Assert.False(Planif("bDup").Enabled)
        Next
    End Sub

    <Fact>
    Public Sub FindShowsTheSearchButtonsWithEntriesAndAddTheNewButtons()
        ' The form is closed and reopened so that it loads the smaller seed, which has one task
        ' and one file but no export. Menu 1281 is then expected to set AddOrSrc to FIND.
        SetData("INSERT INTO ""CRTasks"" VALUES ('T1', 'Ventes')", "INSERT INTO ""CRFiles"" VALUES ('F1', 'T1', 'ventes.rpt')")
        Run(oApp, "close OPT1_PCRB", "menu OPT1_PCRB", "menu 1281")

        Assert.Equal("FIND", oApp.Forms.Item("OPT1_PCRB").DataSources.UserDataSources.Item("AddOrSrc").ValueEx)
        Assert.True(Planif("bSrcTask").Visible AndAlso Planif("bSrcFile").Visible)
        ' Only search buttons whose element kind has rows are expected visible, so bSrcExp stays
        ' hidden while the New buttons are hidden in this mode.
        Assert.False(Planif("bSrcExp").Visible OrElse Planif("bNewTask").Visible)

        Run(oApp, "menu 1282")
        Assert.False(Planif("bSrcTask").Visible OrElse Planif("bSrcFile").Visible)
        Assert.True(Planif("bNewTask").Visible AndAlso Planif("bExportNew").Visible)
    End Sub

    <Fact>
    Public Sub ExecutionModeSwitchesTheScheduleFields()
        Dim oUnits As SAPbouiCOM.ComboBox = Planif("cbUnitVal1").Specific
        ' "-1" is the first unit value and also the one the switch to rbPlanif resets to.
        Assert.Equal("-1", oUnits.ValidValues(0).Value)
        Assert.Equal(4, Planif("cbEachMode").Specific.ValidValues.Count)

        ' Switching to rbPlanif is expected to clear the typed 5, set rbExecMode to "2" and swap
        ' which fields are enabled.
        Run(oApp, "type OPT1_PCRB tValue1 5", "press OPT1_PCRB rbPlanif")
        Assert.Equal("2", oApp.Forms.Item("OPT1_PCRB").DataSources.UserDataSources.Item("rbExecMode").ValueEx)
        Assert.Equal("", Planif("tValue1").Specific.Value)
        Assert.Equal("-1", oUnits.Selected.Value)
        Assert.True(Planif("cbEachMode").Enabled AndAlso Planif("tHour2").Enabled)
        Assert.False(Planif("tValue1").Enabled)

        Run(oApp, "press OPT1_PCRB rbInterval")
        Assert.True(Planif("tValue1").Enabled AndAlso Planif("cbUnitVal1").Enabled)
        Assert.False(Planif("cbEachMode").Enabled OrElse Planif("rPlanif").Visible OrElse Planif("cbValue2").Visible)
    End Sub

    <Fact>
    Public Sub EachModeShowsItsInputs()
        ' cbEachMode index 0 shows tValue2 and item 24, and index 1 hides them. Index 2 shows the
        ' weekday boxes in rPlanif, and index 3 shows only cbValue2 with 24 values.
        Run(oApp, "press OPT1_PCRB rbPlanif", "select OPT1_PCRB cbEachMode 0")
        Assert.True(Planif("tValue2").Visible AndAlso Planif("24").Visible)
        Run(oApp, "select OPT1_PCRB cbEachMode 1")
        Assert.False(Planif("tValue2").Visible OrElse Planif("24").Visible)
        Run(oApp, "select OPT1_PCRB cbEachMode 2")
        Assert.True(Planif("rPlanif").Visible AndAlso Planif("cbLundi").Visible AndAlso Planif("cbDimanche").Visible)
        Run(oApp, "select OPT1_PCRB cbEachMode 3")
        Assert.False(Planif("rPlanif").Visible OrElse Planif("cbLundi").Visible)
        Assert.True(Planif("cbValue2").Visible)
        Assert.Equal(24, Planif("cbValue2").Specific.ValidValues.Count)
    End Sub

    <Fact>
    Public Sub SaveChecksTheHourThenTheSequence()
        ' 0930 is accepted silently and stored as 09:30, while 930 is refused with a message and
        ' left as typed.
        Assert.Equal("", Run(oApp, "type OPT1_PCRB tHour2 0930", "press OPT1_PCRB bSave"))
        Assert.Equal("09:30", Planif("tHour2").Specific.Value)

        Assert.Equal("message: L'heure saisie est incorrecte." & vbLf, Run(oApp, "type OPT1_PCRB tHour2 930", "press OPT1_PCRB bSave").Replace(vbCr, ""))
        Assert.Equal("930", Planif("tHour2").Specific.Value)

        ' The hour is now valid, so the empty row added by bAddSeq is what fails, and the row is
        ' kept.
        Assert.Equal("message: La séquence est incomplète." & vbLf, Run(oApp, "type OPT1_PCRB tHour2 10:00", "press OPT1_PCRB bAddSeq", "press OPT1_PCRB bSave").Replace(vbCr, ""))
        Assert.Equal(1, Seq().Rows.Count)
    End Sub

    <Fact>
    Public Sub LayoutFollowsTheFormSize()
        Assert.Equal(510, Planif("rParams").Left)

        ' Widening the form moves rParams from 510 to 610. bSave sits 50 above the 700 height, and
        ' item 2 sits 85 from the 1200 width.
        Run(oApp, "resize OPT1_PCRB 1200 700")
        Assert.Equal(610, Planif("rParams").Left)
        Assert.Equal(650, Planif("bSave").Top)
        Assert.Equal(1180 - 65, Planif("2").Left)
    End Sub

    <Fact>
    Public Sub SequenceRowsTakeTheChosenExportAndItsName()
        Run(oApp, "press OPT1_PCRB bAddSeq", "press OPT1_PCRB bAddSeq", "dblclick OPT1_PCRB gSeq 0 Export")
        ' ActiveForm.UniqueID is read while the string is built, before Run, so each picker must
        ' already be open from the previous Run call. Picker row 1 gives E2 and row 0 gives E1,
        ' and button 1 confirms.
        Run(oApp, "click " & oApp.Forms.ActiveForm.UniqueID & " gSelect 1", "press " & oApp.Forms.ActiveForm.UniqueID & " 1", "dblclick OPT1_PCRB gSeq 1 Export")
        Run(oApp, "click " & oApp.Forms.ActiveForm.UniqueID & " gSelect 0", "press " & oApp.Forms.ActiveForm.UniqueID & " 1")

        Assert.Equal({"E2", "Ventes Excel", "E1", "Ventes PDF"}, {Seq().GetValue("Export", 0), Seq().GetValue("Name", 0), Seq().GetValue("Export", 1), Seq().GetValue("Name", 1)})
        Assert.Same(oApp.Forms.Item("OPT1_PCRB"), oApp.Forms.ActiveForm)
    End Sub

    <Fact>
    Public Sub ExportChoiceOfNoneOrSeveralClearsTheRowAndCancelKeepsIt()
        Run(oApp, "press OPT1_PCRB bAddSeq", "dblclick OPT1_PCRB gSeq 0 Export")
        Dim sSelect As String = oApp.Forms.ActiveForm.UniqueID
        ' Confirming with two rows chosen clears both cells. Cancelling with button 2 then keeps
        ' the E1 set directly, and confirming with no row clicked clears the cells again.
        Run(oApp, "click " & sSelect & " gSelect 0", "click " & sSelect & " gSelect 1", "press " & sSelect & " 1")
        Assert.Equal({"", ""}, {Seq().GetValue("Export", 0), Seq().GetValue("Name", 0)})

        Seq().SetValue("Export", 0, "E1")
        Run(oApp, "dblclick OPT1_PCRB gSeq 0 Export")
        Run(oApp, "press " & oApp.Forms.ActiveForm.UniqueID & " 2")
        Assert.Equal("E1", Seq().GetValue("Export", 0))

        Run(oApp, "dblclick OPT1_PCRB gSeq 0 Export")
        Run(oApp, "press " & oApp.Forms.ActiveForm.UniqueID & " 1")
        Assert.Equal({"", ""}, {Seq().GetValue("Export", 0), Seq().GetValue("Name", 0)})
    End Sub

End Class
