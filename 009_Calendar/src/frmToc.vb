''' <summary>
''' Builds a 50-section sample document when the button is clicked, giving each section a random
''' title in the Heading style and a random Normal paragraph. Each title is wrapped in a tag holding
''' the bare title text, while the printed heading adds the running section number. The style set-up
''' must come before StartDoc, and the helper functions repeat the random title and text generators
''' of the outline sample.
''' </summary>
Public Class frmToc

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ' Create a document with tagged headings for the TOC
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim i As Int32
        Dim s As String
        With vp
            .Orientation = ZALVINIA.FenreVia.OrientationSettings.orPortrait
            .PageBorder = ZALVINIA.FenreVia.PageBorderSettings.pbBottom
            .Footer = "VSPrint7|TOC Sample|%d"
            .SpaceAfter = "8pt"
            .IndentLeft = "0.75in"
            .Styles.Add("Normal", ZALVINIA.FenreViaStyles.StyleFlagsSettings.vpsAll)
            .SpaceBefore = "20pt"
            .IndentLeft = 0
            .FontBold = True
            .FontSize = 2 * .FontSize
            .Styles.Add("Heading", ZALVINIA.FenreViaStyles.StyleFlagsSettings.vpsAll)
            ' Applying Normal here makes the TOC style start from Normal's settings instead of
            ' Heading's before its own overrides.
            .Styles.Apply("Normal")
            .SpaceAfter = 0
            .IndentLeft = 0
            .FontBold = True
            ' RGB builds an OLE color value that FromOle turns into a dark blue Color.
            .TextColor = System.Drawing.ColorTranslator.FromOle(RGB(0, 0, 150))
            .TableBorder = ZALVINIA.FenreVia.TableBorderSettings.tbNone
            .Styles.Add("TOC", ZALVINIA.FenreViaStyles.StyleFlagsSettings.vpsAll)
            .StartDoc()
            For i = 1 To 50
                ' Title
                s = GetRandomTitle()
                .Styles.Apply("Heading")
                ' With 210 possible titles and 50 sections, two tags can carry the same text; the
                ' section number appears only in the paragraph.
                .StartTag(s, Nothing, Nothing, Nothing, Nothing)
                .Paragraph = CStr(i) + " " + s
                .EndTag()
                ' Text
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
        ' As in the outline sample, Rnd() * UBound rounds to an index, so the first and last word
        ' of each list come up half as often as the others.
        result = result & words(Rnd() * UBound(words)) & " "
        words = Split("Visual Basic|Modern Art|Fast Food|Gardening|Investments", "|")
        result = result & words(Rnd() * UBound(words)) & " "
        words = Split("Quickly|Painlessly|The Hard Way|Slowly|Painfully|With Panache", "|")
        result = result & words(Rnd() * UBound(words))
        Return result
    End Function
    Function GetRandomText() As String
        Dim text As String, i As Integer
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
