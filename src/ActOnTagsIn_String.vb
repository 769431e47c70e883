' Replaces angle-bracket tags in a string with text produced by the matching "Text" actions in
' AC.List. Go checks the brackets, expands the root tag, and then hands each known tag to
' ActOnTag, which rewrites the shared string in place.
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Interop

Module ActOnTagsIn_String
    Public Function Go(S As String, Optional DoScrub As Boolean = False) As String

        ' Equal piece counts mean equal bracket counts: "a<b>c" splits into 2 pieces on each side,
        ' while "a<b" gives 1 and 2 and throws.
        Dim ClosingBracketParts As Integer = S.Split(">").Count
        Dim OpeningBracketParts As Integer = S.Split("<").Count
        If ClosingBracketParts <> OpeningBracketParts Then Throw New Exception("Invalid use of Tag angle brackets in string: " & vbCr & S)

        S = S.Replace("<root>", GetLocalPath(wbEvrinix.Path))

        ' Matches are collected once, before any replacement, so brackets that appear inside
        ' inserted detail text are never scanned.
        Dim TagMC As MatchCollection = Regex.Matches(S, "<.*?>", RegexOptions.IgnoreCase)

        For Each mTag As Text.RegularExpressions.Match In TagMC

            Dim A As Action = AC.List.Find(Function(X) "<" & X.TagID & ">" = mTag.Value AndAlso X.ActionType = "Text")
            If IsNothing(A) Then
                ' Replace changes every copy of the tag, so a repeated tag is handled by its first
                ' match and later matches change nothing.
                S = S.Replace(mTag.Value, "::Tag?::")
                Continue For
            End If

            ActOnTag(A, S, DoScrub)

        Next

        Return S

    End Function

    Private Function ActOnTag(A As Action, ByRef S As String, PerformFilesystemCharacterScrub As Boolean) As String

        Try

            If PerformFilesystemCharacterScrub Then

                ' Each character in the class, which covers colon, slash, angle brackets, question
                ' mark, quote, asterisk, backslash and pipe, becomes an underscore, so "a/b:c"
                ' gives "a_b_c".
                S = S.Replace("<" & A.TagID & ">", Regex.Replace(A.BatchedDetailText(False), "[:/><\?""\*\\\|]", "_"))

            Else

                S = S.Replace("<" & A.TagID & ">", A.BatchedDetailText(False))

            End If

        Catch ex As Exception
            S = S.Replace("<" & A.TagID & ">", "Error Executing Action Detail")
        End Try

        Return S
    End Function

End Module
