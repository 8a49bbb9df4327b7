Imports System.Reflection
Imports Xunit

''' <summary>
''' Each test opens frmmProperties through the host's Manufacturing Properties button on a fresh
''' copy of the example documents, works the dialog from a ModalWatcher action, then checks what the
''' dialog showed and what it wrote to the documents.
''' </summary>
Public Class PropertiesTests

    ''' <summary>
    ''' Presses Manufacturing Properties and hands the dialog to the action; gives the messages shown.
    ''' </summary>
    Private Function OnDialog(ByVal session As (Application As Inventor.Application, AddIn As ValnoTia.ValnoTiaion.ValnoTiaAddInServer), ByVal action As Action(Of frmmProperties)) As List(Of String)
        ' The watcher hands the first modal form to the action from its timer while the dialog is
        ' up, so every action must close the dialog, and each one below does.
        Using watcher As New ModalWatcher(Sub(f) action(CType(f, frmmProperties)))
            Example.Host.Press(session.Application, "Manufacturing Properties")
            ' An exception thrown by the action is added to Messages too, so the tests'
            ' Assert.Empty also fails on errors raised inside the dialog.
            Return watcher.Messages
        End Using
    End Function

    Private Function DocumentNamed(ByVal application As Inventor.Application, ByVal fileName As String) As Inventor.Document
        ' Matched by file name only, since StartOn copies the documents into a new folder each
        ' time; Single throws when no document, or more than one, has that name.
        Return application.Documents.Cast(Of Inventor.Document).Single(Function(d) IO.Path.GetFileName(d.FullFileName) = fileName)
    End Function

    Private Function Value(ByVal application As Inventor.Application, ByVal fileName As String, ByVal setName As String, ByVal propertyName As String) As String
        Return DocumentNamed(application, fileName).PropertySets.Item(setName).Item(propertyName).Value
    End Function

    Private Function Codes(ByVal grid As DataGridView) As String()
        ' Cells that are Nothing or DBNull, such as those of the grid's blank new row, are
        ' dropped.
        Return grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("MatCode").Value).Where(Function(v) Not IsDBNull(v) And v IsNot Nothing).Cast(Of String).ToArray()
    End Function

    <Fact>
    Public Sub OpenShowsTheAssemblyTheMaterialCodesAndTheFilters()
        ' On an assembly the dialog shows Assembly Name, leaves the code box empty, binds the grid
        ' through a BindingSource to MatCodesTbl's five rows, hides MaterialID, shows Thickness
        ' with four decimals, and puts All first in each filter list.
        Dim session = StartOn("Cabinet.iam")
        Dim shown As New List(Of Object)

        Dim messages = OnDialog(session, Sub(dialog)
                                             shown.AddRange({dialog.lblName.Text, dialog.lblPartName.Text, dialog.lblPartDesc.Text, dialog.txtMatCode.Text,
                                                             CType(dialog.gvMatCodes.DataSource, BindingSource).DataSource Is MatCodesTbl, MatCodesTbl.Rows.Count,
                                                             String.Join("|", dialog.gvMatCodes.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("MatCode").Value)),
                                                             dialog.gvMatCodes.Columns("MaterialID").Visible, dialog.gvMatCodes.Columns("Thickness").DefaultCellStyle.Format,
                                                             String.Join("|", dialog.cboMaterial.Items.Cast(Of String)), String.Join("|", dialog.cboCode.Items.Cast(Of String)),
                                                             String.Join("|", dialog.cboThickness.Items.Cast(Of String))})
                                             dialog.btnClose.PerformClick()
                                         End Sub)

        Assert.Empty(messages)
        Assert.Equal(New Object() {"Assembly Name:", "Cabinet", "Base cabinet", "", True, 5, "BP075|BP050|MDF075|MEL075|ACR025", False, "N4", "All|Birch Plywood|MDF", "All|BP075", "All|0.7500"}, shown)
    End Sub

    <Fact>
    Public Sub UpdateFiltersTheCodesByMaterialCodeAndThickness()
        Dim session = StartOn("Side.ipt")
        Dim filtered As New List(Of String())

        Dim messages = OnDialog(session, Sub(dialog)
                                             ' Each tuple is material, code and thickness. The
                                             ' expected results show that matching ignores case,
                                             ' that an empty box works like All, that a partial
                                             ' code such as "m" picks MDF075 and MEL075, and that
                                             ' thickness is compared by value, so "0.5" picks
                                             ' BP050.
                                             For Each codeFilter In {("birch", "All", "All"), ("", "m", ""), ("All", "All", "0.7500"), ("Birch", "bp", "0.5"), ("All", "All", "All")}
                                                 dialog.cboMaterial.Text = codeFilter.Item1
                                                 dialog.cboCode.Text = codeFilter.Item2
                                                 dialog.cboThickness.Text = codeFilter.Item3
                                                 dialog.btnUpdate.PerformClick()
                                                 filtered.Add(Codes(dialog.gvMatCodes))
                                             Next
                                             dialog.Close()
                                         End Sub)

        Assert.Empty(messages)
        Assert.Equal({"BP075", "BP050"}, filtered(0))
        Assert.Equal({"MDF075", "MEL075"}, filtered(1))
        Assert.Equal({"BP075", "MDF075", "MEL075"}, filtered(2))
        Assert.Equal({"BP050"}, filtered(3))
        Assert.Equal({"BP075", "BP050", "MDF075", "MEL075", "ACR025"}, filtered(4))
    End Sub

    <Fact>
    Public Sub DoubleClickingARowPutsItsCodeInTheCodeBox()
        Dim session = StartOn("Side.ipt")
        Dim picked As New List(Of String)

        Dim messages = OnDialog(session, Sub(dialog)
                                             ' The handler is private, so it is called by
                                             ' reflection with a built event rather than through a
                                             ' real double click.
                                             Dim doubleClick As MethodInfo = GetType(frmmProperties).GetMethod("gvMatCodes_CellDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance)
                                             ' Row -1 is the header row, so the box keeps the
                                             ' part's stored BP075.
                                             doubleClick.Invoke(dialog, {dialog.gvMatCodes, New DataGridViewCellEventArgs(1, -1)})
                                             picked.Add(dialog.txtMatCode.Text)
                                             ' Row 2 is the third row in the grid's order, MDF075.
                                             doubleClick.Invoke(dialog, {dialog.gvMatCodes, New DataGridViewCellEventArgs(1, 2)})
                                             picked.Add(dialog.txtMatCode.Text)
                                             dialog.Close()
                                         End Sub)

        Assert.Empty(messages)
        Assert.Equal({"BP075", "MDF075"}, picked)
    End Sub

    <Fact>
    Public Sub ApplyWritesTheCodeAndThicknessToThePartAndCloseAnswersOK()
        Dim session = StartOn("Side.ipt")
        Dim result As DialogResult

        Dim messages = OnDialog(session, Sub(dialog)
                                             ' Typed in lower case; the stored Stock Number comes
                                             ' out as MDF075.
                                             dialog.txtMatCode.Text = "mdf075"
                                             dialog.btnApply.PerformClick()
                                             dialog.btnClose.PerformClick()
                                             result = dialog.DialogResult
                                         End Sub)

        Assert.Empty(messages)
        Assert.Equal(DialogResult.OK, result)
        Assert.Equal("MDF075", Value(session.Application, "Side.ipt", "Design Tracking Properties", "Stock Number"))
        ' The comment carries the chosen code's thickness, 0.75, written with four decimals.
        Assert.Equal("Part Thickness = 0.7500", Value(session.Application, "Side.ipt", "Inventor Summary Information", "Comments"))
    End Sub

    <Fact>
    Public Sub ApplyToAnAssemblyWritesTheCodeToThePartsThatPassTheFilters()
        Dim session = StartOn("Cabinet.iam")
        Dim application As Inventor.Application = session.Application
        ' A zero area keeps Side.ipt out of the apply, as the last assertion expects: it keeps
        ' BP075 and an empty comment.
        DocumentNamed(application, "Side.ipt").Area = 0
        Dim summary As String = "Inventor Summary Information"
        Dim tracking As String = "Design Tracking Properties"
        ' Padding that the apply trims, leaving "Edge band".
        DocumentNamed(application, "Shelf.ipt").PropertySets.Item(summary).Item("Comments").Value = "  Edge band  "

        Dim messages = OnDialog(session, Sub(dialog)
                                             dialog.txtMatCode.Text = "mdf075"
                                             dialog.cboMaterial.Text = "MDF"
                                             ' An empty thickness counts as All, as in the filter
                                             ' test.
                                             dialog.cboThickness.Text = ""
                                             dialog.btnApply.PerformClick()
                                             dialog.btnClose.PerformClick()
                                         End Sub)

        Assert.Empty(messages)
        ' Shelf passes the MDF filter and gets the code, and its comment is trimmed rather than
        ' replaced by a thickness line.
        Assert.Equal({"MDF075", "Edge band"}, {Value(application, "Shelf.ipt", tracking, "Stock Number"), Value(application, "Shelf.ipt", summary, "Comments")})
        ' Back.ipt is left without a code.
        Assert.Equal({"", "Part Thickness = 0.5000"}, {Value(application, "Back.ipt", tracking, "Stock Number"), Value(application, "Back.ipt", summary, "Comments")})
        Assert.Equal({"BP075", ""}, {Value(application, "Side.ipt", tracking, "Stock Number"), Value(application, "Side.ipt", summary, "Comments")})
    End Sub

    <Fact>
    Public Sub CancelPutsTheStoredCodeBack()
        Dim session = StartOn("Side.ipt")
        Dim after As String = Nothing
        Dim result As DialogResult

        Dim messages = OnDialog(session, Sub(dialog)
                                             ' Cancel must put the stored BP075 back in the box
                                             ' and write nothing to the part.
                                             dialog.txtMatCode.Text = "XYZ"
                                             dialog.btnCancel.PerformClick()
                                             after = dialog.txtMatCode.Text
                                             result = dialog.DialogResult
                                         End Sub)

        Assert.Empty(messages)
        Assert.Equal("BP075", after)
        Assert.Equal(DialogResult.Cancel, result)
        Assert.Equal("BP075", Value(session.Application, "Side.ipt", "Design Tracking Properties", "Stock Number"))
    End Sub

End Class
