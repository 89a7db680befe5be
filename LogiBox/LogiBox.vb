' Hosts a rich text box in which the user builds a logical condition from braced expressions
' joined by AND and OR, with optional parentheses, and turns it into query text. Expressions enter
' only through AddExpression, which writes "{display}" into the box and adds an object to
' me_Expressions. LogiText later walks the braces in text order, pairs the n-th brace with entry n
' of the collection and swaps in that entry's WHERE text, while FROMText joins the distinct FROM
' texts. All typed characters are swallowed, so the buttons and the Delete key are the only edits.
' Routines set mb_DoingSelChange around their own selection changes so that p_SelectionChange does
' not widen them.
Imports Microsoft.VisualBasic.Constants
Imports System.Math
Imports RegNum.RegNum

''' <summary>
''' LicenseManager.Validate in the constructor uses the provider named here.
''' </summary>
<System.ComponentModel.LicenseProvider(GetType(PeldeRex.ConquestLicenseProvider))> _
Public Class LogiBox
    Inherits PeldeRex.VALTETIAControl

    ''' <summary>
    ''' p_DoDelete raises this with the ExpressionKey of each entry just before it removes that
    ''' entry from the collection.
    ''' </summary>
    Public Event ExpressionRemoved(ByVal Key As String)

    ''' <summary>
    ''' Holds the licence object returned by LicenseManager.Validate in the constructor.
    ''' </summary>
    Private me_Licence As PeldeRex.ConquestLicenseProvider.ConquestLicence
    ''' <summary>
    ''' LogiBox_Resize never lets the control get narrower than this or shorter than mci_MinHeight.
    ''' </summary>
    Private mci_MinWidth As Integer = 250
    Private mci_MinHeight As Integer = 150
    ''' <summary>
    ''' Character index of the caret or insertion mark. Syntax checks, inserts and AddExpression set
    ''' it, and p_SetInsertPos reads it.
    ''' </summary>
    Private mi_InsertPos As Integer = 0
    ''' <summary>
    ''' Only AddExpression changes this, and it only ever increases it, so the keys it generates do
    ''' not repeat while the control exists.
    ''' </summary>
    Private mi_ExprKey As Integer = 0
    ''' <summary>
    ''' When True, p_SetInsertPos draws a red "|" at mi_InsertPos inside the text itself, and
    ''' LogiText removes that marker before it reads the text.
    ''' </summary>
    Private mb_ShowInsertPos As Boolean = False
    ''' <summary>
    ''' Must hold one entry per brace pair, in the same order as the braces in rtbMain.Text, because
    ''' LogiText and p_DoDelete pair the two by position.
    ''' </summary>
    Private me_Expressions As New Expressions
    ''' <summary>
    ''' While True, p_SelectionChange does nothing. This keeps programmatic selection and text
    ''' changes from being widened.
    ''' </summary>
    Private mb_DoingSelChange As Boolean = False

    Sub New()

        ' The registration fields are set before validation so the provider can see them. Validate
        ' throws if the licence is refused, and then the control is never built.
        With CType(Me, PeldeRex.RegInfo)
            .ApplicationNumber = Convert.ToUInt32(10)
            .CheckDate = Date.Now
        End With
        me_Licence = CType(System.ComponentModel.LicenseManager.Validate(GetType(LogiBox), Me), PeldeRex.ConquestLicenseProvider.ConquestLicence)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call

    End Sub 'New

    ''' <summary>
    ''' Decides whether an AND/OR token may go at the caret. The caret must not be inside braces,
    ''' and no operator may already touch it. An empty box always allows it.
    ''' </summary>
    Private Function p_CanInsert() As Boolean

        Dim i_Start, i_Stop As Integer
        Dim i_SelStart As Integer
        Dim s_Text As String
        Dim s_Sub As String
        Dim b_CanInsert As Boolean

        i_SelStart = rtbMain.SelectionStart
        s_Text = rtbMain.Text

        If s_Text.Length = 0 Then
            b_CanInsert = True
        Else

            If i_SelStart = 0 Then
                i_Start = 0
                i_Stop = 0
            Else
                If i_SelStart = 0 Then
                    i_Start = -1
                Else
                    ' LastIndexOf with a start index searches backward from the character just
                    ' left of the caret.
                    i_Start = s_Text.LastIndexOf("{", i_SelStart - 1)
                End If
                If i_SelStart = 0 Then
                    i_Stop = -1
                Else
                    i_Stop = s_Text.LastIndexOf("}", i_SelStart - 1)
                End If
            End If
            ' The caret is outside braces when the last "}" before it is at or after the last "{"
            ' before it. When neither brace is found, both values are -1, which also passes.
            b_CanInsert = i_Start <= i_Stop

            If b_CanInsert Then
                ' Looks at up to two characters on each side of the caret. In "{a} AND {b}" with
                ' the caret at 6, the window 4..8 is "AND ", so the insert is refused.
                i_Start = Max(0, i_SelStart - 2)
                i_Stop = Min(s_Text.Length, i_SelStart + 2)
                s_Sub = s_Text.Substring(i_Start, i_Stop - i_Start)
                b_CanInsert = s_Sub.IndexOf("AND") = -1
            End If

            If b_CanInsert Then
                ' Looks at one character on each side, which is enough to catch a caret inside the
                ' two-letter "OR".
                i_Start = Max(0, i_SelStart - 1)
                i_Stop = Min(s_Text.Length, i_SelStart + 1)
                s_Sub = s_Text.Substring(i_Start, i_Stop - i_Start)
                b_CanInsert = s_Sub.IndexOf("OR") = -1
            End If

        End If

        p_CanInsert = b_CanInsert

    End Function 'p_CanInsert

    ''' <summary>
    ''' Runs four checks in order, and each runs only if the earlier ones passed. The first failure
    ''' selects the offending text, sets mi_InsertPos, shows a message and beeps. Returns True only
    ''' when every check passes.
    ''' </summary>
    Private Function p_CheckSyntax() As Boolean

        Dim b_Mismatch As Boolean
        Dim s_Text As String
        Dim s_Part As String
        Dim i_Len As Integer
        Dim i_Count As Integer
        Dim i_Pos As Integer
        Dim i_PosOR As Integer
        Dim i_PosAND As Integer
        Dim i_Start As Integer

        s_Text = rtbMain.Text

        i_Count = 0
        b_Mismatch = False

        ' Ensure parenthesis match and at least one expression inside them
        i_Pos = 0
        lblMessage.Text = ""
        mb_DoingSelChange = True
        ' The loop stops without advancing on the first ")" that has no match, so i_Pos points at
        ' it. i_Start keeps the "(" that opened the current top-level group.
        Do While i_Pos < s_Text.Length And Not b_Mismatch

            Select Case s_Text.Substring(i_Pos, 1)
                Case "("
                    If i_Count = 0 Then
                        i_Start = i_Pos
                    End If
                    i_Count += 1
                Case ")"
                    i_Count -= 1
            End Select
            b_Mismatch = i_Count < 0
            If Not b_Mismatch Then
                i_Pos += 1
            End If
        Loop
        ' Opens that are never closed also count as a mismatch. The selection then goes to the "("
        ' that opened the last top-level group, so for "(a) (b" it lands on index 4.
        b_Mismatch = b_Mismatch Or i_Count > 0
        If b_Mismatch Then
            If i_Count > 0 Then
                rtbMain.SelectionStart = i_Start
            Else
                rtbMain.SelectionStart = i_Pos
            End If
            rtbMain.SelectionLength = 1
            mi_InsertPos = rtbMain.SelectionStart
            lblMessage.Text = "Parenthesis Mismatch"
            Beep()
        End If

        ' Search for two sets of braces together  (should have AND or OR between them)
        If Not b_Mismatch Then
            i_Pos = 0
            ' Looks for a "}" directly followed by "{". For "{a}{b}" the "}" is at 2, so the
            ' selection covers "}{" and the insert position falls between the two braces.
            Do While i_Pos < s_Text.Length And Not b_Mismatch
                i_Pos = s_Text.IndexOf("}", i_Pos + 1)
                If i_Pos = -1 Then
                    i_Pos = s_Text.Length
                Else
                    ' When the "}" is the last character, nothing follows it. The next IndexOf
                    ' starts at the text length and returns -1, which ends the loop.
                    If i_Pos = s_Text.Length - 1 Then
                        ' b_Mismatch set correctly for the "{" case
                    Else
                        b_Mismatch = s_Text.Substring(i_Pos + 1, 1) = "{"
                    End If
                End If
            Loop
            If b_Mismatch Then
                rtbMain.SelectionStart = i_Pos
                rtbMain.SelectionLength = 2
                mi_InsertPos = rtbMain.SelectionStart + 1
                lblMessage.Text = "Operator Required"
                Beep()
            End If
        End If

        ' Ensure 2 AND's or OR's in a row not found
        If Not b_Mismatch Then
            ' Each pass finds the earliest AND or OR at or after i_Pos, moves i_Pos one past its
            ' start and keeps that start in i_Len. It then flags an error when another operator
            ' starts within four characters, as in "{a} AND OR {b}".
            i_Pos = 0
            Do While i_Pos < s_Text.Length And Not b_Mismatch
                i_PosAND = s_Text.IndexOf("AND", i_Pos)
                If i_PosAND = -1 Then
                    i_PosAND = s_Text.Length
                End If
                i_PosOR = s_Text.IndexOf("OR", i_Pos)
                If i_PosOR = -1 Then
                    i_PosOR = s_Text.Length
                End If
                ' Both searches failed, so no operators remain to check.
                If i_PosAND = s_Text.Length And i_PosOR = s_Text.Length Then Exit Do

                i_Pos = Min(i_PosAND, i_PosOR) + 1

                i_Len = i_Pos - 1

                i_PosAND = s_Text.IndexOf("AND", i_Pos)
                i_PosOR = s_Text.IndexOf("OR", i_Pos)
                ' VB's And binds tighter than Or, so this reads as (AND found and near) Or (OR
                ' found and near).
                b_Mismatch = (Not i_PosAND = -1) And i_PosAND - i_Pos <= 4 Or _
                            (Not i_PosOR = -1) And i_PosOR - i_Pos <= 4
            Loop

            ' The selection runs from the first operator to the end of the nearer one after it.
            ' With only the OR found: start 4, length 8 + 2 - 4 = 6, covering "AND OR".
            If b_Mismatch Then
                ' When both kinds of operator follow, the earlier one sets the end of the
                ' selection. An AND adds 3 characters and an OR adds 2.
                If Not i_PosAND = -1 And (i_PosOR = -1 Or i_PosAND < i_PosOR) Then
                    i_Len = i_PosAND + 3 - i_Len
                ElseIf Not i_PosOR = -1 Then
                    i_Len = i_PosOR + 2 - i_Len
                End If
                ' i_Pos - 1 is the start of the first operator.
                rtbMain.SelectionStart = i_Pos - 1
                rtbMain.SelectionLength = i_Len
                mi_InsertPos = rtbMain.SelectionStart
                lblMessage.Text = "Consecutive Operators"
                Beep()
            End If
        End If

        ' Ensure both sides of AND/OR have at least one expression or opening parenthesis
        If Not b_Mismatch Then
            ' Each operator needs non-blank text on its left that does not end in "(", and
            ' non-blank text on its right that does not start with ")". In "( AND {a})" the left
            ' side trims to "(", so the check fails.
            i_Pos = 0
            Do While i_Pos < s_Text.Length And Not b_Mismatch
                i_PosAND = s_Text.IndexOf("AND", i_Pos)
                If i_PosAND = -1 Then
                    i_PosAND = s_Text.Length
                End If
                i_PosOR = s_Text.IndexOf("OR", i_Pos)
                If i_PosOR = -1 Then
                    i_PosOR = s_Text.Length
                End If
                ' The two positions are equal only when both searches failed, since both then hold
                ' the text length. Setting i_Pos to that length ends the loop.
                If i_PosAND = i_PosOR Then
                    i_Pos = i_PosAND
                Else
                    i_Pos = Min(i_PosAND, i_PosOR)

                    ' The whole text before the operator is trimmed, so only its last non-blank
                    ' character matters.
                    s_Part = s_Text.Substring(0, i_Pos).Trim
                    If s_Part.Length = 0 OrElse _
                                    s_Part.Substring(s_Part.Length - 1, 1) = "(" Then
                        b_Mismatch = True
                        rtbMain.SelectionStart = i_Pos - 1
                        mi_InsertPos = i_Pos - 1
                        rtbMain.SelectionLength = 0
                        lblMessage.Text = "Missing expression"
                        Beep()
                    End If

                    If i_PosAND < i_PosOR Then
                        i_Len = 3
                    Else
                        i_Len = 2
                    End If

                    ' When both sides fail, the right-side selection and message are the ones left
                    ' showing.
                    s_Part = s_Text.Substring(i_Pos + i_Len, s_Text.Length - (i_Pos + i_Len)).Trim
                    If s_Part.Length = 0 OrElse _
                                    s_Part.Substring(0, 1) = ")" Then
                        b_Mismatch = True
                        rtbMain.SelectionStart = i_Pos + i_Len
                        mi_InsertPos = i_Pos + i_Len
                        rtbMain.SelectionLength = 0
                        lblMessage.Text = "Missing expression"
                        Beep()
                    End If
                    ' Moving one past the operator's start makes the next IndexOf find the
                    ' following operator.
                    i_Pos += 1
                End If
            Loop
        End If

        mb_DoingSelChange = False

        p_CheckSyntax = Not b_Mismatch
    End Function 'p_CheckSyntax

    ''' <summary>
    ''' Removes from me_Expressions the entries whose braces lie in the current selection. It must
    ''' run before the selected text is cut, because it counts braces in the current text.
    ''' </summary>
    Private Function p_DoDelete()

        Dim i_CurExpr, i_ExprCount, i_Pos As Integer
        Dim exo_Expr As [Expression]
        Dim s_Text As String

        mb_DoingSelChange = True

        s_Text = rtbMain.Text
        'Find index of codes to delete where cursor is positioned
        i_CurExpr = 0
        ' i_CurExpr ends as the number of "{" before the selection start, which is the collection
        ' position of the first brace in the selection.
        i_Pos = s_Text.IndexOf("{")
        While Not i_Pos = -1 And _
                i_Pos < rtbMain.SelectionStart
            i_CurExpr += 1
            i_Pos = s_Text.IndexOf("{", i_Pos + 1)
        End While
        'Find number of codes in selected text
        i_ExprCount = 0
        ' The first pass adds one without searching. It stands for the brace or group that the
        ' widened selection begins with. After that, each "{" from two characters in up to the
        ' selection end adds one. A selection of length 0 or 1 counts nothing.
        i_Pos = rtbMain.SelectionStart + 1
        While Not i_Pos = -1 And _
                i_Pos < rtbMain.SelectionStart + rtbMain.SelectionLength
            i_ExprCount += 1
            i_Pos = s_Text.IndexOf("{", i_Pos + 1)
        End While
        ' Every pass reads and removes at the same index i_CurExpr, and the event fires before
        ' each removal.
        For i_Pos = 1 To i_ExprCount
            exo_Expr = me_Expressions(i_CurExpr)
            If Not exo_Expr Is Nothing Then
                RaiseEvent ExpressionRemoved(exo_Expr.ExpressionKey)
                me_Expressions.Remove(i_CurExpr)
            End If
        Next i_Pos
    End Function 'p_DoDelete

    ''' <summary>
    ''' Walks left from i_StartPos and stops at a "{", or a "(" with no unmatched ")" met on the
    ''' way, or at the first character, but only at or before i_MinCheck. i_LSPos receives the
    ''' index of that character.
    ''' </summary>
    Private Sub p_FindLeftSide(ByVal i_StartPos As Integer, ByVal i_MinCheck As Integer, ByRef i_LSPos As Integer)

        Dim i_Idx As Integer
        Dim b_Done As Boolean
        Dim b_ParenthOneMet As Boolean
        Dim i_ParenthCount As Integer
        Dim s_Char As String
        Dim s_Text As String

        s_Text = rtbMain.Text

        i_Idx = i_StartPos
        i_ParenthCount = 0
        b_ParenthOneMet = False
        Do
            ' The character examined is the one left of i_Idx, so i_StartPos acts as an exclusive
            ' end and must be at least 1.
            s_Char = s_Text.Substring(i_Idx - 1, 1)
            ' Brackets are counted only after a ")" has been seen. Before that, a "(" with a count
            ' of zero ends the scan at once. After it, the scan ends at the "(" that balances the
            ' count back to zero.
            b_ParenthOneMet = b_ParenthOneMet Or s_Char = ")"
            If b_ParenthOneMet Then
                If (s_Char = ")") Then
                    i_ParenthCount += 1
                ElseIf (s_Char = "(") Then
                    i_ParenthCount -= 1
                End If
            End If

            b_Done = s_Char = "{" And i_ParenthCount = 0 Or _
                        i_Idx = 1
            b_Done = b_Done Or i_ParenthCount = 0 And s_Char = "("
            ' Stopping is allowed only at or before i_MinCheck, so the result never lies right of
            ' the original selection start. Index 0 is always accepted.
            b_Done = b_Done And i_Idx - 1 <= i_MinCheck
            If Not b_Done Then
                i_Idx -= 1
            End If
        Loop While Not b_Done

        i_LSPos = i_Idx - 1

    End Sub 'p_FindLeftSide

    ''' <summary>
    ''' Mirrors p_FindLeftSide to the right. It examines the character at i_Idx and stops at a "}"
    ''' or balancing ")" with a count of zero, or at the last character, but only at or after
    ''' i_MinCheck. i_StartPos must be a valid index.
    ''' </summary>
    Private Sub p_FindRightSide(ByVal i_StartPos As Integer, ByVal i_MinCheck As Integer, ByRef i_RSPos As Long)

        Dim i_Idx As Integer
        Dim b_Done As Boolean
        Dim b_ParenthOneMet As Boolean
        Dim i_ParenthCount As Integer
        Dim s_Char As String
        Dim s_Text As String

        s_Text = rtbMain.Text
        i_Idx = i_StartPos
        i_ParenthCount = 0
        b_ParenthOneMet = False
        Do
            s_Char = s_Text.Substring(i_Idx, 1)
            b_ParenthOneMet = b_ParenthOneMet Or s_Char = "("
            If b_ParenthOneMet Then
                If (s_Char = "(") Then
                    i_ParenthCount += 1
                ElseIf (s_Char = ")") Then
                    i_ParenthCount -= 1
                End If
            End If

            b_Done = s_Char = "}" And i_ParenthCount = 0 Or _
                        i_Idx = s_Text.Length - 1
            b_Done = b_Done Or i_ParenthCount = 0 And s_Char = ")"
            b_Done = b_Done And i_Idx >= i_MinCheck
            If Not b_Done Then
                i_Idx += 1
            End If
        Loop While Not b_Done

        i_RSPos = i_Idx

    End Sub 'p_FindRightSide

    Private Sub p_GetLeftAndRightText(ByRef s_TextLeft As String, ByRef s_TextRight As String)
        ' Splits the text at the caret and ignores any selection length.
        s_TextLeft = rtbMain.Text.Substring(0, rtbMain.SelectionStart)
        s_TextRight = rtbMain.Text.Substring(rtbMain.SelectionStart, rtbMain.Text.Length - rtbMain.SelectionStart)
    End Sub 'p_GetLeftAndRightText

    ''' <summary>
    ''' Wraps the selected text in parentheses by pasting "(" at its start and ")" after its end.
    ''' The clipboard is overwritten.
    ''' </summary>
    Private Sub p_InsertParenthesis()
        Dim o_TextStart As Object
        Dim i_TextEnd As Object

        If rtbMain.SelectionLength > 0 Then

            mb_DoingSelChange = True

            o_TextStart = rtbMain.SelectionStart
            ' For a selection starting at 4 with length 3, i_TextEnd is 7. After "(" goes in at 4,
            ' the old end moves to 8, so the caret goes to 7 + 1 to put ")" right after the text.
            i_TextEnd = o_TextStart + rtbMain.SelectionLength
            ' Collapsing the selection makes the paste insert "(" rather than replace the selected
            ' text.
            rtbMain.SelectionLength = 0

            ' Add the parenthesis before and after the text
            Clipboard.SetDataObject("(")
            rtbMain.Paste()
            rtbMain.SelectionStart = i_TextEnd + 1
            Clipboard.SetDataObject(")")
            rtbMain.Paste()

            mb_DoingSelChange = False

        End If

    End Sub 'p_InsertParenthesis

    ''' <summary>
    ''' Pastes an operator at the caret only when p_CanInsert allows it, then leaves the caret and
    ''' mi_InsertPos just after the token. Paste replaces any current selection.
    ''' </summary>
    Private Sub p_InsertToken(ByVal s_Token As String)

        Dim i_StartPos As Integer

        If p_CanInsert() Then
            mb_DoingSelChange = True
            i_StartPos = rtbMain.SelectionStart
            Clipboard.SetDataObject(s_Token)
            rtbMain.Paste()
            rtbMain.SelectionStart = i_StartPos + s_Token.Length
            mi_InsertPos = i_StartPos + s_Token.Length
            mb_DoingSelChange = False
        End If

    End Sub 'p_InsertToken

    ''' <summary>
    ''' Returns True when the caret lies between a "{" before it and the next "}" at or after it. In
    ''' "{a} AND {b}", a caret at 1 gives True, because the braces are at 0 and 2. A caret at 5
    ''' gives False, because that "}" is at 2.
    ''' </summary>
    Private Function p_IsInExpression() As Boolean

        Dim b_Result As Boolean = False
        Dim i_Pos, i_PosEnd As Integer
        Dim s_Text As String

        s_Text = rtbMain.Text
        If rtbMain.SelectionStart = 0 Then
            b_Result = False
        Else
            i_Pos = s_Text.LastIndexOf("{", rtbMain.SelectionStart - 1)
            i_PosEnd = s_Text.IndexOf("}", i_Pos + 1)
            b_Result = i_Pos > -1 And i_Pos < rtbMain.SelectionStart And i_PosEnd >= rtbMain.SelectionStart
        End If

        p_IsInExpression = b_Result

    End Function 'p_IsInExpression

    Private Sub p_RemoveOps()
        Dim exo_Expr As [Expression]
        Dim s_Text As String

        ' Rebuilds the text as each expression's display text in braces, dropping every operator and
        ' parenthesis, and moves the caret to the start.
        For Each exo_Expr In me_Expressions
            ' s_Text starts as Nothing, which & treats as empty, so an empty collection clears the
            ' box. The result has no operators, so "{a}{b}" fails the "Operator Required" check
            ' until operators are added back.
            s_Text = s_Text & "{" & exo_Expr.Expression & "}"
        Next exo_Expr
        mb_DoingSelChange = True
        rtbMain.Text = s_Text
        rtbMain.SelectionStart = 0
        rtbMain.SelectionLength = 0
        mi_InsertPos = 0
        mb_DoingSelChange = False

    End Sub 'p_RemoveOps

    ''' <summary>
    ''' Widens a non-empty user selection to whole units. It first finds a left edge at or before
    ''' the start, then a right edge at or after the end. Selecting just "a" in "{a} AND {b}" (start
    ''' 1, length 1) gives an end of 2, a left edge of 0 and a right edge of 2, so the selection
    ''' becomes "{a}".
    ''' </summary>
    Private Sub p_SelectionChange()
        Dim i_LSPos As Integer
        Dim i_RSPos As Integer
        Dim o_Length As Object

        If mb_DoingSelChange Then Exit Sub

        If rtbMain.SelectionLength = 0 Then Exit Sub

        ' The end is clamped to the last index. The check that it is above 0 keeps p_FindLeftSide
        ' from reading before index 0.
        o_Length = Min(rtbMain.SelectionStart + rtbMain.SelectionLength, rtbMain.Text.Length - 1)
        If o_Length > 0 Then

            p_FindLeftSide(o_Length, rtbMain.SelectionStart, i_LSPos)
            p_FindRightSide(i_LSPos, o_Length, i_RSPos)
            ' Changing the selection here may raise SelectionChanged again (on Mono not for
            ' every change), so the flag keeps the widened selection from being widened again.
            mb_DoingSelChange = True
            If rtbMain.SelectionStart <> i_LSPos Then
                rtbMain.SelectionStart = i_LSPos
            End If
            If rtbMain.SelectionLength <> i_RSPos - i_LSPos + 1 Then
                ' Both edges are inclusive, hence the + 1.
                rtbMain.SelectionLength = i_RSPos - i_LSPos + 1
            End If
            mb_DoingSelChange = False

        End If

    End Sub 'p_SelectionChange

    ''' <summary>
    ''' With mb_ShowInsertPos set, it inserts a red "|" marker at mi_InsertPos. Otherwise it deletes
    ''' the character at mi_InsertPos, taken to be the marker, and moves a caret that was right of
    ''' it back by one. Marker at 5 and caret at 8 give caret 7.
    ''' </summary>
    Private Sub p_SetInsertPos()
        Dim s_LeftText As String
        Dim s_RightText As String
        Dim s_TextAll As String
        Dim i_StartInsert As Integer

        mb_DoingSelChange = True

        If mb_ShowInsertPos Then
            rtbMain.SelectionStart = mi_InsertPos
            p_GetLeftAndRightText(s_LeftText, s_RightText)
            s_TextAll = s_LeftText & "|" & s_RightText
            rtbMain.SelectionColor = System.Drawing.Color.Blue
            rtbMain.SelectionColor = System.Drawing.Color.Black
            ' Assigning Text resets the box's contents. The marker is coloured afterwards by
            ' selecting it.
            rtbMain.Text = s_TextAll
            rtbMain.SelectionStart = mi_InsertPos
            rtbMain.SelectionLength = 1
            rtbMain.SelectionColor = System.Drawing.Color.Red
            rtbMain.SelectionLength = 0
        Else

            i_StartInsert = rtbMain.SelectionStart

            rtbMain.SelectionStart = mi_InsertPos
            p_GetLeftAndRightText(s_LeftText, s_RightText)
            If s_RightText.Length = 0 Then
                s_TextAll = s_LeftText
            Else
                ' Drops the first character of the right side, the one at mi_InsertPos.
                s_TextAll = s_LeftText & s_RightText.Substring(1, s_RightText.Length - 1)
            End If
            rtbMain.SelectionColor = System.Drawing.Color.Black
            rtbMain.Text = s_TextAll
            If i_StartInsert > mi_InsertPos Then i_StartInsert -= 1
            rtbMain.SelectionStart = i_StartInsert
            mi_InsertPos = i_StartInsert
        End If

        mb_DoingSelChange = False

    End Sub 'p_SetInsertPos

    Private Sub btnAND_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAND.Click
        ' The surrounding spaces matter: the Simple-mode cleanup in btnDeleteExpr_Click and the
        ' four-character window in p_CheckSyntax both expect " AND ".
        p_InsertToken(" AND ")
        rtbMain.Focus()
    End Sub

    Private Sub btnBraces_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBraces.Click
        p_RemoveOps()
    End Sub

    Private Sub btnCheckSyntax_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCheckSyntax.Click
        p_CheckSyntax()
        rtbMain.Focus()
    End Sub

    Private Sub btnDeleteExpr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteExpr.Click
        ' Deletion happens in this order: the collection entries for the selection are removed,
        ' then the selected text is cut, then the joining " AND " is tidied.
        rtbMain.Focus()
        p_DoDelete()
        rtbMain.Cut()
        ' Simple-mode text is "{a} AND {b} AND {c}". Cutting "{b}" leaves " AND  AND ", which the
        ' Replace collapses, and cutting the first or last brace leaves a leading or trailing "
        ' AND ", which is trimmed.
        If mi_Mode = LB_Modes.LB_MD_Simple Then
            If rtbMain.Text.StartsWith(" AND ") Then
                rtbMain.Text = rtbMain.Text.Substring(5)
            ElseIf rtbMain.Text.EndsWith(" AND ") Then
                rtbMain.Text = rtbMain.Text.Substring(0, rtbMain.Text.Length - 5)
            Else
                rtbMain.Text = rtbMain.Text.Replace(" AND  AND ", " AND ")
            End If
        End If
    End Sub

    Private Sub btnOR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOR.Click
        p_InsertToken(" OR ")
        rtbMain.Focus()
    End Sub

    Private Sub btnParenthesis_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnParenthesis.Click
        p_InsertParenthesis()
    End Sub

    Private Sub LogiBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Only Advanced mode enables the editing buttons. Mode only stores its value, so it must
        ' be set before Load to affect them here.
        btnAND.Enabled = mi_Mode = LB_Modes.LB_MD_Advanced
        btnOR.Enabled = mi_Mode = LB_Modes.LB_MD_Advanced
        btnBraces.Enabled = mi_Mode = LB_Modes.LB_MD_Advanced
        btnParenthesis.Enabled = mi_Mode = LB_Modes.LB_MD_Advanced
        btnCheckSyntax.Enabled = mi_Mode = LB_Modes.LB_MD_Advanced
        lblMessage.Text = ""
        ttMain.SetToolTip(btnDeleteExpr, "Delete selected expression.")
    End Sub

    Private Sub LogiBox_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Dim i_MinWidth As Integer = mci_MinWidth
        Dim i_Width As Integer
        Dim i_Height As Integer
        i_Width = Max(i_MinWidth, Me.Size.Width)
        i_Height = Max(mci_MinHeight, Me.Size.Height)
        ' The box is kept 4 pixels narrower and 28 shorter than the panel. Setting Me.Size may
        ' raise Resize again, but the sizes are then already at least the minimum, so the same
        ' values are applied.
        Me.pnlMain.Size = New Size(i_Width, i_Height)
        Me.rtbMain.Size = New Size(i_Width - 4, i_Height - 28)
        Me.Size = New Size(i_Width, i_Height)
        ' The message label fills the width to the right of the delete button, less 12 pixels.
        Me.lblMessage.Size = New Size(i_Width - 12 - (btnDeleteExpr.Left + btnDeleteExpr.Width), lblMessage.Height)
    End Sub

    Private Sub rtbMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles rtbMain.KeyDown
        Select Case e.KeyCode
            ' Delete does what the delete button does, which also tidies the joining " AND " in
            ' Simple mode. Home and End move the caret, and every other key is swallowed.
            Case Keys.Delete
                btnDeleteExpr_Click(btnDeleteExpr, EventArgs.Empty)
                e.Handled = True
            Case Keys.Home, Keys.End
            Case Else
                e.Handled = True
        End Select
    End Sub

    Private Sub rtbMain_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rtbMain.MouseDown
        ' The flag is cleared so the selection this click makes is always passed through
        ' p_SelectionChange.
        mb_DoingSelChange = False
        lblMessage.Text = ""
        ' Inside a brace, AND and OR are disabled, and selecting one character lets
        ' p_SelectionChange widen the selection to the whole brace.
        If p_IsInExpression() Then
            btnAND.Enabled = False
            btnOR.Enabled = False
            rtbMain.SelectionLength = 1
        Else
            btnAND.Enabled = mi_Mode = LB_Modes.LB_MD_Advanced
            btnOR.Enabled = mi_Mode = LB_Modes.LB_MD_Advanced
        End If

    End Sub

    Private Sub rtbMain_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles rtbMain.KeyPress
        ' Every typed character is discarded, so the text changes only through the control's own
        ' routines.
        e.Handled = True
    End Sub

    Private Sub rtbMain_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rtbMain.SelectionChanged
        p_SelectionChange()
    End Sub

    ''' <summary>
    ''' Off has the same value as LB_MD_Simple (0), and LB_MD_Advanced is 1.
    ''' </summary>
    Public Enum LB_Modes
        LB_MD_Simple = 0
        LB_MD_Advanced
        Off = LB_MD_Simple
    End Enum

    Private mi_Mode As LB_Modes = LB_Modes.LB_MD_Simple

    ''' <summary>
    ''' Advanced mode inserts "{expression}" at the caret. Simple mode always appends, joining with
    ''' " AND " when the box is not empty. An empty s_Key makes the running counter the key.
    ''' </summary>
    Public Sub AddExpression(ByVal s_Expression As String, Optional ByVal s_Key As String = "", Optional ByVal s_Code As String = "")
        Dim exo_Expr As [Expression]
        Dim i_ExprCount, i_Pos As Integer
        Dim s_Text As String

        If mi_Mode = LB_Modes.LB_MD_Advanced Then
            ' The braces counted here are the ones before the insertion point: the caret in
            ' Advanced mode, or the end of the text in Simple mode. That count equals the index
            ' LogiText will use for the new brace.
            s_Text = rtbMain.Text.Substring(0, rtbMain.SelectionStart)
        Else
            s_Text = rtbMain.Text
        End If

        i_ExprCount = 0
        i_Pos = s_Text.IndexOf("{")
        While Not i_Pos = -1
            i_ExprCount += 1
            i_Pos = s_Text.IndexOf("{", i_Pos + 1)
        End While

        ' Add the expression
        mi_ExprKey += 1
        If s_Key.Length = 0 Then
            exo_Expr = me_Expressions.Add(mi_ExprKey, s_Expression, i_ExprCount)
        Else
            exo_Expr = me_Expressions.Add(s_Key, s_Expression, i_ExprCount)
        End If
        exo_Expr.Code = s_Code

        mb_DoingSelChange = True

        Dim s_Text1 As String
        Dim s_Text2 As String
        If mi_Mode = LB_Modes.LB_MD_Simple Then
            If rtbMain.Text.Length > 0 Then
                rtbMain.Text &= " AND {" & s_Expression & "}"
            Else
                rtbMain.Text = "{" & s_Expression & "}"
            End If
        Else
            i_Pos = rtbMain.SelectionStart

            p_GetLeftAndRightText(s_Text1, s_Text2)

            rtbMain.Text = s_Text1 & _
                            "{" & s_Expression & "}" & _
                            s_Text2

            ' The caret goes just past the closing brace. A caret at 4 with "x=1" inserted gives 4
            ' + 3 + 2 = 9.
            rtbMain.SelectionStart = i_Pos + s_Expression.Length + 2

            mi_InsertPos = rtbMain.SelectionStart

        End If

        mb_DoingSelChange = False

    End Sub 'AddExpression

    ''' <summary>
    ''' Joins each entry's non-empty FROM text with ", ", skipping any text already contained in the
    ''' joined text. Entries "A", "B", "A" give "A, B".
    ''' </summary>
    Public ReadOnly Property FROMText() As String
        Get
            Dim exo_Expr As [Expression]
            Dim s_FROM As String
            Dim s_TextAll As String
            Dim s_FROMComma As String

            s_TextAll = ""
            s_FROMComma = ""

            For Each exo_Expr In me_Expressions
                s_FROM = exo_Expr.FROM
                If s_FROM.Length > 0 Then
                    ' Check if we need to add to it, ie looking for exact text so a table can be in key and expression
                    If s_TextAll.IndexOf(s_FROM) = -1 Then
                        If s_TextAll.Length = 0 Then
                            s_TextAll = s_FROM
                        Else
                            s_TextAll &= ", " & s_FROM
                        End If
                    End If
                End If
            Next exo_Expr

            FROMText = s_TextAll
        End Get
    End Property

    ''' <summary>
    ''' Copies the text between braces unchanged and replaces each brace with the WHERE of the
    ''' matching entry, counting from index 0. "{a} AND ({b} OR {c})" becomes W0 &amp; " AND ("
    ''' &amp; W1 &amp; " OR " &amp; W2 &amp; ")".
    ''' </summary>
    Public ReadOnly Property LogiText() As String
        Get
            Dim s_TextAll As String
            Dim exo_Expr As [Expression]
            Dim i_StartPos, i_BracePos As Integer
            Dim i_ExprIdx As Integer
            Dim s_TextKeyPos As String

            s_TextAll = ""

            ' A shown marker is removed before the text is read and then redrawn, so the "|" never
            ' reaches the result.
            If mb_ShowInsertPos Then
                mb_ShowInsertPos = False
                p_SetInsertPos()
                s_TextKeyPos = rtbMain.Text
                mb_ShowInsertPos = True
                p_SetInsertPos()
            Else
                s_TextKeyPos = rtbMain.Text
            End If

            i_StartPos = 0
            i_ExprIdx = 0
            Do While i_StartPos < s_TextKeyPos.Length
                i_BracePos = s_TextKeyPos.IndexOf("{", i_StartPos)
                If (i_BracePos >= 0) Then
                    exo_Expr = me_Expressions(i_ExprIdx)
                    i_ExprIdx += 1
                    If (i_BracePos = i_StartPos) Then
                        s_TextAll &= exo_Expr.WHERE
                    Else
                        s_TextAll = s_TextAll & s_TextKeyPos.Substring(i_StartPos, i_BracePos - i_StartPos) & exo_Expr.WHERE
                    End If
                    ' Skips to the "}" that closes this brace, and the copy resumes just after it.
                    i_BracePos = s_TextKeyPos.IndexOf("}", i_BracePos)
                    i_StartPos = i_BracePos + 1
                Else
                    s_TextAll &= s_TextKeyPos.Substring(i_StartPos, s_TextKeyPos.Length - i_StartPos)
                    i_StartPos = s_TextKeyPos.Length
                End If
            Loop

            LogiText = s_TextAll
        End Get
    End Property

    ''' <summary>
    ''' The setter only stores the mode. Button states are set from it in Load and in MouseDown.
    ''' </summary>
    Public Property Mode() As LB_Modes
        Get
            Mode = mi_Mode
        End Get
        Set(ByVal Value As LB_Modes)
            mi_Mode = Value
        End Set
    End Property

End Class
