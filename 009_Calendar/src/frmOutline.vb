''' <summary>
''' Builds a sample document of 50 numbered headings on three levels, each followed by random Normal
''' text, when the button is clicked. The click handler defines the styles, starts the document,
''' then runs a small state machine whose state picks each heading's level while h1, h2 and h3 carry
''' the numbering across passes. GetRandomTitle and GetRandomText supply the words, with
''' GetRandomText joining sentences from GetRandomSentence.
''' </summary>
Public Class frmOutline

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ' Create a random outline
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim i As Integer
        Dim s As String
        Dim h1 As Integer, h2 As Integer, h3 As Integer
        Dim state As Integer
        With vp
            .Orientation = ZALVINIA.FenreVia.OrientationSettings.orPortrait
            .PageBorder = ZALVINIA.FenreVia.PageBorderSettings.pbBottom
            .Footer = "VSPrint7|Outline Sample|%d"
            .SpaceAfter = "8pt"
            .IndentLeft = "0.75in"
            ' Each Styles.Add records the settings built up so far, and later styles start from
            ' them, so Heading1 inherits the 8pt space after, and Heading2 and Heading3 keep the
            ' bold and 20pt space before.
            .Styles.Add("Normal", ZALVINIA.FenreViaStyles.StyleFlagsSettings.vpsAll)
            .SpaceBefore = "20pt"
            .IndentLeft = 0
            .FontBold = True
            .FontSize = 2 * .FontSize
            .Styles.Add("Heading1", ZALVINIA.FenreViaStyles.StyleFlagsSettings.vpsAll)
            .IndentLeft = "0.25in"
            ' Scaling is relative to the Heading1 size: with a 10pt base, Heading1 is 20pt and
            ' Heading2 and Heading3 are 16pt.
            .FontSize = .FontSize * 0.8
            .FontUnderline = True
            .Styles.Add("Heading2", ZALVINIA.FenreViaStyles.StyleFlagsSettings.vpsAll)
            .IndentLeft = "0.5in"
            .FontUnderline = False
            .Styles.Add("Heading3", ZALVINIA.FenreViaStyles.StyleFlagsSettings.vpsAll)
            .Styles.Apply("Normal")
            .StartDoc()
            For i = 1 To 50

                ' random kind of headings
                s = GetRandomTitle()
                ' state is 0 on the first pass, so the outline opens at level 1, and deeper levels
                ' are reached only one step at a time.
                Select Case state
                    Case 0 ' first level
                        h1 += 1
                        h2 = 0
                        h3 = 0
                        s = CStr(h1) + ": " + s
                        ' optionally, go to level 2
                        .Styles.Apply("Heading1")
                        ' The tag text puts the heading level before the bar, then the numbered
                        ' title, e.g. 1|2: Using Gardening Slowly.
                        .StartTag("1|" + s, Nothing, Nothing, Nothing, Nothing)
                        .Paragraph = s
                        .EndTag()
                        If Rnd() < 0.5 Then
                            state = 1
                        End If

                    Case 1 ' second level
                        h2 += 1
                        h3 = 0
                        s = CStr(h1) + "." + CStr(h2) + ": " + s
                        ' optionally, go to level 3 or back to level 1
                        .Styles.Apply("Heading2")
                        .StartTag("2|" + s, Nothing, Nothing, Nothing, Nothing)
                        .Paragraph = s
                        .EndTag()
                        ' From level 2 the next heading goes back to level 1 or down to level 3
                        ' with probability 0.25 each, and stays at level 2 otherwise.
                        If Rnd() < 0.5 Then
                            If Rnd() < 0.5 Then
                                state = 0
                            Else
                                state = 2
                            End If
                        End If
                    Case 2 ' third level
                        h3 += 1
                        s = CStr(h1) + "." + CStr(h2) + "." + CStr(h3) + ": " + s
                        .Styles.Apply("Heading3")
                        .StartTag("3|" + s, Nothing, Nothing, Nothing, Nothing)
                        .Paragraph = s
                        .EndTag()
                        ' Level 3 never returns straight to level 1; it stays or climbs to level 2
                        ' with even odds, and h3 keeps counting until a new level 2 heading resets
                        ' it.
                        If Rnd() < 0.5 Then
                            state = 1
                        End If
                End Select

                ' random text
                s = GetRandomText()
                .Styles.Apply("Normal")
                .Paragraph = s

            Next
            .EndDoc()
        End With
    End Sub
    Function GetRandomTitle() As String
        Dim result As String
        Dim words As Object
        words = Split("Learning|Explaining|Examining|Understanding|Applying|Using|Destroying", "|")
        ' Rnd() * UBound gives a Single in [0, 6) for seven words, implicitly rounded to the
        ' nearest index, so indexes 0 and 6 each get half the chance of the others.
        result = result & words(Rnd() * UBound(words)) & " "
        words = Split("Visual Basic|Modern Art|Fast Food|Gardening|Investments", "|")
        result = result & words(Rnd() * UBound(words)) & " "
        words = Split("Quickly|Painlessly|The Hard Way|Slowly|Painfully|With Panache", "|")
        result = result & words(Rnd() * UBound(words))
        Return result
    End Function
    Function GetRandomText() As String
        Dim text As String, i As Integer
        ' The bound CInt(10 + Rnd() * 50) ranges from 10 to 60, so each block holds 11 to 61
        ' sentences, with a line break after each at probability 0.3.
        For i = 0 To CInt(10 + Rnd() * 50)
            text = text & GetRandomSentence()
            If Rnd() < 0.3 Then text = text & vbCrLf
        Next
        Return text
    End Function
    Function GetRandomSentence() As String
        Dim sentence As String
        Dim words As Object
        words = Split("Artists|Modern thinkers|Gardeners|Experts|Some people", "|")
        sentence = sentence & words(Rnd() * UBound(words)) & " "
        words = Split("know|seem to think about|would care about|often discuss|dream about", "|")
        sentence = sentence & words(Rnd() * UBound(words)) & " "
        words = Split("the movies|chicken soup|tea|many things|sushi|my car", "|")
        sentence = sentence & words(Rnd() * UBound(words)) & " "
        words = Split("incessantly|with joy|too much|easily|without reason|rapidly|sadly", "|")
        sentence = sentence & words(Rnd() * UBound(words))
        Return sentence & ". "
    End Function
End Class
