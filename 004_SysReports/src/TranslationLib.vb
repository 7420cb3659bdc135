''' <summary>
''' Translates and mirrors Windows Forms screens for the active language held in MySysLanguage.
''' Trans looks a string up in the Dictionary element of the language XML file and falls back to the
''' original text, logging it to MissedWords.txt. SetFormlanguage is the entry point for a form. It
''' first walks the control tree mirroring positions and swapping anchors, then walks it again
''' setting RightToLeft, label alignment and text per control type. Both walks recurse only into
''' types ObjIsContainer accepts, and letters in each control's Tag switch individual steps on or
''' off.
''' </summary>
Module TranslationLib

    ''' <summary>
    ''' Scans the dictionary's child nodes in order and returns the Value of the first node whose
    ''' Key equals s exactly, case included. Passing xmlDic reuses an already loaded document
    ''' instead of reading the language file on every call.
    ''' </summary>
    Public Function Trans(ByVal s As String, Optional ByRef xmlDic As Xml.XmlDocument = Nothing) As String
        Dim xPage As New Xml.XmlDocument
        Dim nodeDic As Xml.XmlNode
        ' No active language or empty input skips both the lookup and the missed-word log.
        If MySysLanguage.Name = "" OrElse s = "" Then Return s
        If xmlDic Is Nothing Then
            xPage.Load(MySysLanguage.File)
        Else
            xPage = xmlDic
        End If
        Dim nodeList As Xml.XmlNodeList = xPage.SelectSingleNode("//Dictionary").ChildNodes
        For Each nodeDic In nodeList
            If nodeDic.Attributes.ItemOf("Key").Value = s Then
                Return nodeDic.Attributes.ItemOf("Value").Value
            End If
        Next
        ' Reached only when no key matched; the text is appended to the missed-words file in
        ' append mode and returned untranslated.
        Dim srw As IO.StreamWriter
        srw = My.Computer.FileSystem.OpenTextFileWriter("\MissedWords.txt", True)
        srw.WriteLine(s)
        srw.Close()
        Return s
    End Function

    Public Sub SetFormlanguage(ByVal f As Form)
        ' Without a language file the form is left as designed.
        If MySysLanguage.File = "" Then Exit Sub
        ' Positions are mirrored before texts change. The border width is the form's outer width
        ' minus its client width, e.g. 816 - 800 = 16.
        SetControlsPos(f, f.Size.Width - f.ClientSize.Width)
        SetControlsAtt(f)
    End Sub

    Private Sub SetControlsPos(ByRef Cont As Object, ByVal BorderWidth As Integer)
        Dim ContainedCont As Object
        Dim Tag As String
        For Each ContainedCont In Cont.Controls
            Tag = ContainedCont.Tag
            ' Tag letters are read from the value StrPart(Tag, 1, ",") gives. p leaves the control
            ' and all its children untouched; n lets a one-sided anchor flip.
            Dim IsPreserved As Boolean = Not (Tag = "" OrElse StrPart(Tag, 1, ",") = "") AndAlso (StrPart(Tag, 1, ",").Contains("p"))
            Dim IsNormal As Boolean = Not (Tag = "" OrElse StrPart(Tag, 1, ",") = "") AndAlso (StrPart(Tag, 1, ",").Contains("n"))
            If Not IsPreserved Then
                If MySysLanguage.Direction = MySysLanguage.LangDir.Left Then
                    If IsNormal AndAlso Not ObjIsFixed(ContainedCont) Then
                        ' Only one-sided horizontal anchors flip; a control anchored both Left and
                        ' Right, or neither, keeps its anchor.
                        If (ContainedCont.Anchor And AnchorStyles.Right) AndAlso Not (ContainedCont.Anchor And AnchorStyles.Left) Then
                            ContainedCont.Anchor = ContainedCont.Anchor - AnchorStyles.Right + AnchorStyles.Left
                        ElseIf (ContainedCont.Anchor And AnchorStyles.Left) AndAlso Not (ContainedCont.Anchor And AnchorStyles.Right) Then
                            ContainedCont.Anchor = ContainedCont.Anchor - AnchorStyles.Left + AnchorStyles.Right
                        End If
                    End If
                End If
                ' Mirrors X inside the parent: parent width 400, X 10, width 100 and border 16
                ' give 400 - 110 - 16 = 274. Nested containers are called with border 0.
                If Not ObjIsFixed(ContainedCont) Then ContainedCont.Location = New Point(Cont.Width - (ContainedCont.Width + ContainedCont.Location.X) - BorderWidth, ContainedCont.Location.Y)
                If ObjIsContainer(ContainedCont) Then SetControlsPos(ContainedCont, 0)
            End If
        Next
    End Sub

    Private Sub SetControlsAtt(ByRef Cont As Object)
        Dim ContainedCont As Object
        For Each ContainedCont In Cont.Controls
            SetControlAtt(ContainedCont)
            If ObjIsContainer(ContainedCont) Then SetControlsAtt(ContainedCont)
        Next
    End Sub

    ''' <summary>
    ''' Tag flags: a keeps label alignment, d keeps RightToLeft, t keeps the text as is.
    ''' </summary>
    Private Sub SetControlAtt(ByVal o As Object)
        Dim Tag As String
        Dim ControlType As String
        Dim xPage As New Xml.XmlDocument
        Tag = o.Tag
        ControlType = o.GetType.ToString
        ' Strips namespace prefixes so the Select matches short names, e.g.
        ' System.Windows.Forms.Button becomes Button and C1.Win.C1Input.C1Button becomes
        ' C1Input.C1Button.
        If ControlType.StartsWith("System.Windows.Forms.") Then ControlType = ControlType.Substring(21)
        If ControlType.StartsWith("C1.Win.") Then ControlType = ControlType.Substring(7)
        Dim IsAligned As Boolean = Not (Tag = "" OrElse StrPart(Tag, 1, ",") = "") AndAlso (StrPart(Tag, 1, ",").Contains("a"))
        Dim IsFlowPanel As Boolean = Not (Tag = "" OrElse StrPart(Tag, 1, ",") = "") AndAlso (StrPart(Tag, 1, ",").Contains("d"))
        Dim IsTranslated As Boolean = Not (Tag = "" OrElse StrPart(Tag, 1, ",") = "") AndAlso (StrPart(Tag, 1, ",").Contains("t"))
        ' Loaded once per control and handed to Trans, so each text lookup below reuses it.
        xPage.Load(MySysLanguage.File)
        Select Case ControlType
            Case "Button", "C1Input.C1Button"
                If Not IsFlowPanel AndAlso MySysLanguage.Direction = MySysLanguage.LangDir.Left Then o.RightToLeft = RightToLeft.No
                If Not IsTranslated AndAlso o.Text <> "" Then o.Text = Trans(o.Text, xPage)
            Case "CheckBox", "RadioButton"
                If Not IsFlowPanel AndAlso MySysLanguage.Direction = MySysLanguage.LangDir.Left Then o.RightToLeft = RightToLeft.No
                If Not IsTranslated AndAlso o.Text <> "" Then o.Text = Trans(o.Text, xPage)
            Case "Label", "C1Input.C1Label"
                If Not IsFlowPanel AndAlso MySysLanguage.Direction = MySysLanguage.LangDir.Left Then o.RightToLeft = RightToLeft.No
                If Not IsTranslated AndAlso o.Text <> "" Then o.Text = Trans(o.Text, xPage)
                ' Only the three right-aligned variants switch to left; centre and left alignments
                ' stay.
                If Not IsAligned AndAlso MySysLanguage.Direction = MySysLanguage.LangDir.Left Then
                    If o.TextAlign = ContentAlignment.TopRight Then
                        o.TextAlign = ContentAlignment.TopLeft
                    ElseIf o.TextAlign = ContentAlignment.MiddleRight Then
                        o.TextAlign = ContentAlignment.MiddleLeft
                    ElseIf o.TextAlign = ContentAlignment.BottomRight Then
                        o.TextAlign = ContentAlignment.BottomLeft
                    End If
                End If
            Case "GroupBox"
                If Not IsFlowPanel AndAlso MySysLanguage.Direction = MySysLanguage.LangDir.Left Then o.RightToLeft = RightToLeft.No
                If Not IsTranslated AndAlso o.Text <> "" Then o.Text = Trans(o.Text, xPage)
            Case "TextBox", "RichTextBox", "MaskedTextBox", "ComboBox", "C1Input.C1TextBox", "C1List.C1Combo", "ListBox", "ListView"
                If Not IsFlowPanel AndAlso MySysLanguage.Direction = MySysLanguage.LangDir.Left Then o.RightToLeft = RightToLeft.No
            Case "C1Command.C1MainMenu"
                If MySysLanguage.Direction = MySysLanguage.LangDir.Left Then o.RightToLeft = RightToLeft.No
            ' Listed types get no change here; containers among them are still recursed by
            ' SetControlsAtt.
            Case "PictureBox", "ProgressBar", "PropertyGrid", "SplitContainer", "TableLayoutPanel", "TabControl", "Panel", "ContextMenuStrip", "C1Command.C1DockingTabPage"
            Case "C1FlexGrid.C1FlexGrid"
                If MySysLanguage.Direction = MySysLanguage.LangDir.Left Then o.RightToLeft = RightToLeft.No
                ' Translates row 0 of every column whatever the tag flags. These Trans calls pass
                ' no document, so each one reloads the language file.
                For c As Integer = 0 To o.Cols.Count - 1
                    o.Item(0, c) = Trans(o.Item(0, c))
                Next
            Case "SecurityApp.InputGrid"
                If MySysLanguage.Direction = MySysLanguage.LangDir.Left Then o.RightToLeft = RightToLeft.No
            Case "C1Command.C1DockingTab"
                For i As Integer = 0 To o.TabPages.Count - 1
                    o.TabPages(i).Text = Trans(o.TabPages(i).Text)
                Next
            ' Unlisted control types are left unchanged.
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Decides which controls both walks descend into.
    ''' </summary>
    Private Function ObjIsContainer(ByVal o As Object) As Boolean
        Return (TypeOf o Is GroupBox) Or (TypeOf o Is Panel) Or (TypeOf o Is FlowLayoutPanel) Or (TypeOf o Is SplitContainer) Or (TypeOf o Is TabControl) Or (TypeOf o Is TableLayoutPanel) Or (TypeOf o Is C1.Win.C1Command.C1CommandDock) Or (TypeOf o Is C1.Win.C1Command.C1DockingTab) Or (TypeOf o Is C1.Win.C1Command.C1DockingTabPage)
    End Function

    ''' <summary>
    ''' Fixed controls are neither moved nor re-anchored, though containers among them are still
    ''' recursed.
    ''' </summary>
    Private Function ObjIsFixed(ByVal o As Object) As Boolean
        Return (TypeOf o Is C1.Win.C1Command.C1MainMenu) Or (TypeOf o Is C1.Win.C1Command.C1CommandDock) Or (TypeOf o Is C1.Win.C1Command.C1DockingTabPage)
    End Function

End Module
