''' <summary>The start: the forms' resources, the licence check, what frmMain_Load does after it.</summary>
Public Class StartupTests

    <Fact>
    Public Sub EveryFormOpensWithItsResources()
        OnUi(Sub()
                 ' Main is Forms(0), and it is the one form left undisposed at the end. The casts
                 ' below depend on this order: index 1 is frmChange, 5 is frmProgress and 6 is
                 ' frmReplace.
                 Dim Forms() As Form = {Main, New frmChange(), New frmCheck(), New frmKaiName(), New frmMakeFilter(),
                                        New frmProgress(), New frmReplace(), New frmTable(), New frmVer(), New frmAttri()}
                 For Each F As Form In Forms
                     Assert.False(F.ClientSize.IsEmpty, F.Name)
                     ' AllControls recurses, so controls nested inside tab pages, panels or group
                     ' boxes are checked along with top-level ones.
                     For Each C As Control In AllControls(F)
                         Assert.False(C.Size.IsEmpty, F.Name & "." & C.Name)
                         ' Only unbound buttons, labels, check boxes, radio buttons and tab pages
                         ' must carry text. Any control named Label1, in any form, may be empty.
                         If C.DataBindings.Count = 0 AndAlso (TypeOf C Is Button OrElse TypeOf C Is Label OrElse TypeOf C Is CheckBox OrElse TypeOf C Is RadioButton OrElse TypeOf C Is TabPage) Then
                             Assert.False(C.Text = "" AndAlso C.Name <> "Label1", F.Name & "." & C.Name & " has no text")
                         End If
                     Next
                 Next
                 Assert.Equal("利用する", Main.UsedButton.Text)
                 Assert.Equal(New String() {"基本設定", "置換設定(段)", "置換設定(字)"}, Main.TabControl.TabPages.Cast(Of TabPage).Select(Function(P) P.Text).ToArray())
                 Dim Change As frmChange = CType(Forms(1), frmChange)
                 Assert.Equal(New Object() {"変換", "逆変換"}, Change.ChangeComboBox.Items.Cast(Of Object).ToArray())
                 Assert.Equal(2, Change.RSaveComboBox.Items.Count)
                 Dim Replace As frmReplace = CType(Forms(6), frmReplace)
                 Assert.Equal(4, Replace.LeftComboBox.Items.Count)
                 Assert.Equal(4, Replace.RightComboBox.Items.Count)
                 Assert.Equal(FormStartPosition.Manual, Replace.StartPosition)
                 Assert.False(CType(Forms(5), frmProgress).CarefulLabel.Visible)
                 ' Skip(1) leaves Main alive, because the other tests in the document keep using
                 ' it after this one.
                 For Each F As Form In Forms.Skip(1)
                     F.Dispose()
                 Next
             End Sub)
    End Sub

    ''' <summary>
    ''' Walks depth-first and yields each parent before its children. For a tab control holding page
    ''' P with button B, the order is the tab control, then P, then B.
    ''' </summary>
    Private Iterator Function AllControls(ByVal Parent As Control) As IEnumerable(Of Control)
        For Each C As Control In Parent.Controls
            Yield C
            For Each Child As Control In AllControls(C)
                Yield Child
            Next
        Next
    End Function

    <Fact>
    Public Sub LicenceCheckRefuses()
        OnUi(Sub()
                 ' The base path is set first, as the program's start does, and the check must
                 ' then return False.
                 F_MYBasePathSet()
                 Assert.False(F_CheckSecurity())
             End Sub)
    End Sub

    <Fact>
    Public Sub StartupAfterTheChecksPreparesFrmMain()
        OnUi(Sub()
                 StartMain()
                 ' The True argument is passed to F_ExistFile as it stands. The assertion only
                 ' needs the conversion script to be present under g_MYBasePath once StartMain has
                 ' run.
                 Assert.True(F_ExistFile(g_MYBasePath & "MCB2-conv.pl", True))
                 Assert.Equal("Notepad", g_TextEditorPath)
                 Assert.Equal(g_DefaultTempPath & "B2xmlUTL\", g_B2xmlUTLTempFolder)
                 Assert.True(F_ExistDirectory(g_B2xmlUTLTempFolder))
                 ' The folder exists but is empty. TableJobTests.Dispose restores this same state
                 ' after each of its tests.
                 Assert.Empty(Directory.GetFileSystemEntries(g_B2xmlUTLTempFolder))
                 Assert.NotEqual("", g_ActivePerlPath)
                 ' Indices 0 to 2 cover the three table names in g_DataTableName, each of which
                 ' must name a table in the data set.
                 For I As Integer = 0 To 2
                     Assert.NotNull(g_XMLBaseDataSet.Tables(g_DataTableName(I)))
                 Next
                 Assert.Equal(0, Main.TabControl.SelectedIndex)
                 Assert.Equal(0, Main.BaseDGV.Rows.Count)
                 Assert.Equal("", g_XMLFileName)
             End Sub)
    End Sub
End Class
