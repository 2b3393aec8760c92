' Builds four demonstration documents with the printer control `vp`, one per button, using named
' text styles that the form's Load handler defines once. Load records a "Default" snapshot and
' then derives "Title", "Normal" and "Code" from it. Each click handler runs StartDoc, switches
' between those styles by name while it writes paragraphs, tables, pictures and tags, and finishes
' with EndDoc. The style names are shared state between Load and the handlers, so Load must run
' before any button is clicked. A handler that misspells a style name or applies one Load never
' added would not get the formatting it expects.
Imports VSPrinter = ZALVINIA.FenreVia

Public Class frmNewStuff

Public Sub New()
    InitializeComponent()
End Sub

''' <summary>
''' Runs before any button handler can fire, so the styles are ready for every document. Orientation
''' is set first, so the "Default" snapshot taken below includes portrait orientation.
''' </summary>
Private Sub frmNewStuff_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' defaults
    vp.Orientation = VSPrinter.OrientationSettings.orPortrait

    ' define styles
    With vp
        ' save current style as default
        .Styles.Add("Default", ZALVINIA.FenreViaStyles.StyleFlagsSettings.vpsAll)

        ' define title format (base on Default)
        .FontName = "Tahoma"
        .FontSize = 22
        .FontBold = True
        .FontUnderline = True
        .SpaceAfter = "12pt"
        ' "Title" is saved with the vpsContent flag, not vpsAll. It records the Tahoma 22pt bold,
        ' underlined settings made just above it.
        .Styles.Add("Title", ZALVINIA.FenreViaStyles.StyleFlagsSettings.vpsContent)

        ' define normal format (based on Default)
        .Styles.Apply("Default")
        .FontName = "Tahoma"
        .FontSize = 16
        .IndentLeft = "0.5in"
        .SpaceAfter = "8pt"
        .Styles.Add("Normal", ZALVINIA.FenreViaStyles.StyleFlagsSettings.vpsContent)

        ' define code format (based on Normal)
        .Styles.Apply("Normal")
        .TextColor = Color.FromArgb(0, 0, 120)
        .FontName = "Courier New"
        .FontSize = 10
        ' Normal is applied first, so this reads Normal's 0.5in indent and adds 500 of the
        ' control's numeric units to it. "Code" therefore sits deeper than body text.
        .IndentLeft = .IndentLeft + 500
        .SpaceAfter = 0
        .Styles.Add("Code", ZALVINIA.FenreViaStyles.StyleFlagsSettings.vpsContent)

        ' Restore default style
        .Styles.Apply("Default")
    End With
End Sub

''' <summary>
''' Writes a two-page document showing the four picture alignment settings. They appear first as
''' free-standing pictures beside their captions and then inside table cells.
''' </summary>
Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
    With vp

        .StartDoc()

        .Styles.Apply("Title")
        .Paragraph = "Improved Picture Rendering"
        .Styles.Apply("Normal")
        .Paragraph = "VSView7 allows you to render pictures with you choice positioning, scaling, alignment, and shading."
        .Paragraph = "The DrawPicture method has two additional parameters, Align and Shade, that can save you a lot of time."
        .Paragraph = "The pictures below were drawn using different alignments:"
        ' A solid brush is set before the four pictures, and each DrawPicture call passes True as
        ' its last argument.
        .BrushStyle = VSPrinter.BrushStyleSettings.bsSolid

        ' The 3.5in right indent keeps the caption paragraphs to the left of the pictures, which
        ' are all placed at x = 4in and are 3in wide.
        .IndentRight = "3.5in"
        .DrawPicture(Pict.Image, "4in", .CurrentY, "3in", "1.5in", VSPrinter.AlignSettings.vppaStretch, True)
        .Paragraph = "Stretch: this is the default setting."
        ' Each picture is drawn at the current vertical position. The next one starts at Y2 plus a
        ' gap: 300 here and after Zoom, 800 after the 0.6in-tall Clip picture.
        .CurrentY = .Y2 + 300
        .DrawPicture(Pict.Image, "4in", .CurrentY, "3in", "1.5in", VSPrinter.AlignSettings.vppaZoom, True)
        .Paragraph = "Zoom: fills the rectangle while preserving the picture's aspect ratio."
        .CurrentY = .Y2 + 300
        .DrawPicture(Pict.Image, "4in", .CurrentY, "3in", "0.6in", VSPrinter.AlignSettings.vppaClip, True)
        .Paragraph = "Clip: retains the original picture size, clipping as needed."
        .CurrentY = .Y2 + 800
        .DrawPicture(Pict.Image, "4in", .CurrentY, "3in", "1.5in", VSPrinter.AlignSettings.vppaTile, True)
        .Paragraph = "Tile: repeats the picture over the entire area (good for backgrounds)."

        .NewPage()

        ' The right indent is cleared so the table's lead-in paragraph uses the full width again.
        .IndentRight = 0
        .Paragraph = "The new settings can also be used in table cells:" & vbCrLf
        .IndentLeft = 0
        .IndentFirst = 0
        .SpaceBefore = 0
        .SpaceAfter = 0
        .StartTable()
        ' The arguments are all -1 for this table-wide setting. IndentLeft was just set to 0, so
        ' the table gets a zero indent.
        .TableCell(VSPrinter.TableCellSettings.tcIndent, -1, -1, -1, -1) = .IndentLeft
        .TableCell(VSPrinter.TableCellSettings.tcRows, -1, -1, -1, -1) = 4
        .TableCell(VSPrinter.TableCellSettings.tcCols, -1, -1, -1, -1) = 2
        .TableCell(VSPrinter.TableCellSettings.tcRowHeight, -1, -1, -1, -1) = "3in"
        .TableCell(VSPrinter.TableCellSettings.tcColWidth, 2, -1, -1, -1) = "2.5in"
        .TableCell(VSPrinter.TableCellSettings.tcColWidth, 4, -1, -1, -1) = "2.5in"
        ' In this table, rows 1 and 3 hold captions and rows 2 and 4 hold the pictures, each with
        ' its own alignment. The first index is the row and the second is the column.
        .TableCell(VSPrinter.TableCellSettings.tcText, 1, 1, -1, -1) = "Stretch: this is the default setting."
        .TableCell(VSPrinter.TableCellSettings.tcPicture, 2, 1, -1, -1) = Pict.Image
        .TableCell(VSPrinter.TableCellSettings.tcPictureAlign, 2, 1, -1, -1) = VSPrinter.AlignSettings.vppaStretch
        .TableCell(VSPrinter.TableCellSettings.tcText, 1, 2, -1, -1) = "Zoom: fills the rectangle while preserving the picture's aspect ratio."
        .TableCell(VSPrinter.TableCellSettings.tcPicture, 2, 2, -1, -1) = Pict.Image
        .TableCell(VSPrinter.TableCellSettings.tcPictureAlign, 2, 2, -1, -1) = VSPrinter.AlignSettings.vppaZoom
        .TableCell(VSPrinter.TableCellSettings.tcText, 3, 1, -1, -1) = "Clip: retains the original picture size, clipping as needed."
        .TableCell(VSPrinter.TableCellSettings.tcPicture, 4, 1, -1, -1) = Pict.Image
        .TableCell(VSPrinter.TableCellSettings.tcPictureAlign, 4, 1, -1, -1) = VSPrinter.AlignSettings.vppaClip
        .TableCell(VSPrinter.TableCellSettings.tcText, 3, 2, -1, -1) = "Tile: repeats the picture over the entire area (good for backgrounds)."
        .TableCell(VSPrinter.TableCellSettings.tcPicture, 4, 2, -1, -1) = Pict.Image
        .TableCell(VSPrinter.TableCellSettings.tcPictureAlign, 4, 2, -1, -1) = VSPrinter.AlignSettings.vppaTile
        .EndTable()

        .EndDoc()
    End With
End Sub

''' <summary>
''' Writes a two-page document that explains styles. Its code samples are printed in the "Code"
''' style; they are only text and are never executed.
''' </summary>
Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
    With vp
        .StartDoc()

        .Styles.Apply("Title")
        .Paragraph = "Define Styles"
        .Styles.Apply("Normal")
        .Paragraph = "VSPrinter now supports styles. You can save the current control state into the Styles collection, and restore it later. Style objects can include any combination of character, paragraph, graphics objects, and page styles."
        .Paragraph = "For example:"
        .Styles.Apply("Code")
        ' The listing is one paragraph joined with vbCrLf, so it keeps its line breaks and stays
        ' in the "Code" formatting. Its values differ from what Load actually sets.
        .Paragraph = "' save current style as default" & vbCrLf & _
            "vp.Styles.Add ""Default"", vpsAll" & vbCrLf & vbCrLf & _
            "' define title format (base on Default)" & vbCrLf & _
            "vp.FontName = ""Tahoma""" & vbCrLf & _
            "vp.FontSize = 16" & vbCrLf & _
            "vp.FontBold = True" & vbCrLf & _
            "vp.FontUnderline = True" & vbCrLf & _
            "vp.SpaceAfter = ""12pt""" & vbCrLf & _
            "vp.Styles.Add ""Title"", vpsContent" & vbCrLf & vbCrLf & _
            "' define normal format (based on Default)" & vbCrLf & _
            "vp.Styles.Apply ""Default""" & vbCrLf & _
            "vp.FontName = ""Times New Roman""" & vbCrLf & _
            "vp.FontSize = 12" & vbCrLf & _
            "vp.IndentLeft = ""1in""" & vbCrLf & _
            "vp.SpaceAfter = ""8pt""" & vbCrLf & _
            "vp.Styles.Add ""Normal"", vpsContent" & vbCrLf & vbCrLf & _
            "' define code format (based on Normal)" & vbCrLf & _
            "vp.Styles.Apply ""Normal""" & vbCrLf & _
            "vp.FontName = ""Courier New""" & vbCrLf & _
            "vp.FontSize = 9" & vbCrLf & _
            "vp.IndentLeft = vp.IndentLeft + 500" & vbCrLf & _
            "vp.SpaceAfter = 0" & vbCrLf & _
            "vp.Styles.Add ""Code"", vpsContent"
        ' Empty paragraphs add vertical space that follows the current style's spacing rules
        ' before the switch back to Normal.
        .Paragraph = ""
        .Styles.Apply("Normal")
        .Paragraph = "You can define all the styles you need when your program loads, and then use them to generate as many documents as you want (this is what this demo does)."
        .Paragraph = "Or you may define your styles and save them to disk, so they can be shared among several applications."
        .NewPage()

        .Paragraph = "Styles are also very convenient for saving the printer object's state before performing some action, then restoring the state when you are done. For example: "
        .Styles.Apply("Code")
        .Paragraph = "vp.Styles.Add ""Save"", vspAll" & vbCrLf & _
            "vp.FontName = ""WingDings""" & vbCrLf & _
            "vp = ""You can't read this because it's in WingDings!""" & vbCrLf & _
            "vp.Styles.Apply(""Save"")"
        .Paragraph = ""
        .Paragraph = ""

        .EndDoc()
    End With
End Sub

''' <summary>
''' Writes a four-page document on tags. A text tag is followed by a chain of hyperlink-style tags,
''' then tags on a picture and a rectangle, and finally a floating tag tied to a page area.
''' </summary>
Private Sub Button3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button3.Click
    With vp
        .StartDoc()

        .Styles.Apply("Title")
        .Paragraph = "Document Tags"
        .Styles.Apply("Normal")
        .Paragraph = "VSPrinter 7 allows you to embed invisible Tags into your documents. Once the tags have been inserted, you can look for them with the FindTag and RetrieveTag methods."
        .Paragraph = "FindTag looks for a tag based on its contents and returns its position."
        .Paragraph = "RetrieveTag looks for a tag based on its position and returns its contents."
        .Paragraph = "For example, the following paragraph is enclosed within a tag. If you point to it with the mouse, VSPrinter will display the contents of the tag in a tooltip."
        .Styles.Apply("Code")
        ' StartTag and EndTag bracket the paragraph, so the tag string is attached to exactly that
        ' text.
        .StartTag("This text is formatted as ""Code"". And this text is stored in a tag within the document.")
        .Paragraph = "THIS PARAGRAPH IS ENCLOSED WITHIN A TAG!! THIS PARAGRAPH IS ENCLOSED WITHIN A TAG!! THIS PARAGRAPH IS ENCLOSED WITHIN A TAG!! THIS PARAGRAPH IS ENCLOSED WITHIN A TAG!! THIS PARAGRAPH IS ENCLOSED WITHIN A TAG!! THIS PARAGRAPH IS ENCLOSED WITHIN A TAG!!"
        .EndTag()
        .Paragraph = ""
        .Paragraph = ""
        .Styles.Apply("Normal")
        .Paragraph = "The above paragraph is enclosed within a tag. If you click on it, VSPrinter will display the contents of the tag."
        ' The tag text follows the "source->target" pattern used by the items on the next page.
        ' Here it points at "Item 1".
        .StartTag("Hyperlinks->Item 1")
        .Paragraph = "The next page shows how you can use tags to create hyperlinks. Click here to go there directly."
        .EndTag()
        .NewPage()

        Dim sNext As String
        .Styles.Apply("Title")
        .Paragraph = "Hyperlinks"
        sNext = "This text is here just to use up some room so the tags are a little far apart. "
        sNext = sNext & sNext & sNext & sNext & sNext & sNext & sNext & sNext & sNext
        sNext = vbCrLf & vbCrLf & sNext & vbCrLf & vbCrLf

        .Styles.Apply("Normal")
        .Paragraph = "You can also use tags for creating hyperlinks that point to other tags embedded within the document. For example, the following items have tags formatted as ADDR_THIS=>ADDR_JUMP. When you click on one of them, it will cause the document to jump from the clicked tag to the one it points to."
        .Paragraph = "Note that the format adopted for the link tags (ADDR_THIS=>ADDR_JUMP) is completely arbitrary. You could define your own format to provide links into other documents (files or URLs), to pop up help, to highlight parts of the document, etc."
        .Paragraph = vbCrLf & vbCrLf
        .FontUnderline = True
        .FontBold = True
        ' This builds a hanging indent. The left indent grows by the 500 tab, and the first line
        ' moves back by the same 500, so "1)" starts at the old indent and the text after the tab
        ' lines up with the wrapped lines.
        .IndentTab = 500
        .IndentLeft = .IndentLeft + .IndentTab
        .IndentFirst = -.IndentTab
        ' "Hanging" is saved with vpsAll, so it also keeps the bold and underline set just above
        ' it. Each item reapplies it and then sets only its own color.
        .Styles.Add("Hanging", ZALVINIA.FenreViaStyles.StyleFlagsSettings.vpsAll)

        .Styles.Apply("Hanging")
        .TextColor = Color.FromArgb(200, 0, 0)
        ' Each item's tag names itself and the next item. The last item points back to "Item 1",
        ' which closes the chain.
        .StartTag("Item 1->Item 2")
        .Paragraph = "1)" & vbTab & "Click here to go to Item 2 (could be on the same page)."
        .EndTag()
        .Styles.Apply("Normal")
        .Paragraph = sNext
        .Styles.Apply("Hanging")
        .TextColor = Color.FromArgb(0, 200, 0)
        .StartTag("Item 2->Item 3")
        .Paragraph = "2)" & vbTab & "Click here to go to Item 3 (could be on the same page)."
        .EndTag()
        .Styles.Apply("Normal")
        .Paragraph = sNext
        .Styles.Apply("Hanging")
        .TextColor = Color.FromArgb(0, 0, 200)
        .StartTag("Item 3->Item 4")
        .Paragraph = "3)" & vbTab & "Click here to go to Item 4 (could be on the same page)."
        .EndTag()
        .Styles.Apply("Normal")
        .Paragraph = sNext
        .Styles.Apply("Hanging")
        .TextColor = Color.FromArgb(200, 200, 0)
        .StartTag("Item 4->Item 5")
        .Paragraph = "4)" & vbTab & "Click here to go to Item 5 (could be on the same page)."
        .EndTag()
        .Styles.Apply("Normal")
        .Paragraph = sNext
        .Styles.Apply("Hanging")
        .TextColor = Color.FromArgb(200, 200, 0)
        .StartTag("Item 5->Item 1")
        .Paragraph = "5)" & vbTab & "This is the last item. Click here to go back to Item 1."
        .EndTag()
        .Styles.Apply("Normal")
        .Paragraph = sNext

        .NewPage()
        .Styles.Apply("Title")
        .Paragraph = "Tags and Pictures"
        .Styles.Apply("Normal")

        .Paragraph = "Normally, tags are associated with ranges of text. You can also associate them with pictures and graphics."
        .Paragraph = "For example, the picture and the rectangle below have tags attached to them:"

        Dim y As Single
        ' The graphics start 500 units below the current text position, so they clear the lead-in
        ' paragraph.
        y = .CurrentY + 500
        ' GetMargins is called before X1 and X2 are read as the horizontal bounds for the picture
        ' and the rectangle.
        .GetMargins()
        .StartTag("This tag is associated with a picture.")
        .DrawPicture(Pict.Image, .X1 + .IndentLeft, y, "3in", "2.5in", VSPrinter.AlignSettings.vppaLeftTop, False)
        ' The rectangle is a 2000-unit square anchored to the right edge, from X2 - 2000 to X2 and
        ' from y to y + 2000.
        .StartTag("This tag is associated with a rectangle.")
        .BrushColor = Color.FromArgb(200, 200, 100)
        .DrawRectangle(.X2 - 2000, y, .X2, y + 2000, 200, 200)
        .EndTag()

        .NewPage()
        .Styles.Apply("Title")
        .Paragraph = "Floating tags"
        .Styles.Apply("Normal")
        .Paragraph = "Finally, you may create 'floating' tags that are associated with areas on the page (rather than bound to text or graphics.) To do that, specify the rectangle when you call the StartTag method."
        .Paragraph = "For example, the rectangle below has a tag associated with its top half."

        .BrushColor = Color.FromArgb(200, 200, 100)
        y = .CurrentY + 500
        ' The rectangle spans from y to y + 4000. The floating tag below covers y to y + 2000,
        ' which is exactly its top half.
        .DrawRectangle(.X1, y, .X2, y + 4000)
        ' This overload passes a rectangle, so the tag is tied to that page area rather than to
        ' text or graphics.
        .StartTag("This tag is associated with the top half of the rectangle.", .X1 + .IndentLeft, y, .X2, y + 2000)

        .EndDoc()
    End With
End Sub

''' <summary>
''' Writes a five-page sample of paragraph alignment, character formatting, a hanging-indent list
''' and a table with row and column spans. The text describes it as a document for RTF or HTML
''' export.
''' </summary>
Private Sub Button4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button4.Click
    With vp
        .StartDoc()

        Dim sText As String

        Dim i As Integer

        .Styles.Apply("Title")
        .Paragraph = "RTF Export"
        .Styles.Apply("Normal")
        .Paragraph = "You can export your VSView7 documents to RTF files, which can be read by most word processors."
        .Paragraph = "VSView7 generates RTF files that preserve the original document's page, paragraph, and character formatting, and includes tables."
        .Paragraph = "Elements not supported by VSView7's RTF export are TextBoxes, Pictures, and graphical commands."

        .Styles.Apply("Title")
        .Paragraph = "Sample Document"
        .Styles.Apply("Normal")
        .Paragraph = "This document can be exported to RTF or HTML. It includes paragraph and character formatting, as well as tables."

        .NewPage()

        .Styles.Apply("Title")
        .Paragraph = "Paragraph Formatting"
        .Styles.Apply("Normal")
        sText = "This paragraph will be rendered with different alignments. "
        ' The font is switched to Times New Roman for the four alignment samples and set back to
        ' Tahoma afterward, which is Normal's font.
        .FontName = "Times New Roman"
        .TextAlign = VSPrinter.TextAlignSettings.taJustTop
        .Paragraph = sText & sText & sText & " This is justified."
        .TextAlign = VSPrinter.TextAlignSettings.taCenterTop
        .Paragraph = sText & sText & sText & " This is centered."
        .TextAlign = VSPrinter.TextAlignSettings.taRightTop
        .Paragraph = sText & sText & sText & " This is right-aligned."
        .TextAlign = VSPrinter.TextAlignSettings.taLeftTop
        .Paragraph = sText & sText & sText & " This is back to the left."
        .FontName = "Tahoma"

        .NewPage()
        .Styles.Apply("Title")
        .Paragraph = "Character Formatting"
        .Styles.Apply("Normal")
        ' The .Text assignments append runs to the same line while changing the font between them.
        ' The closing .Paragraph assignment ends the line.
        .Text = "This line contains text in "
        .FontBold = True
        .Text = "bold, "
        .FontBold = False
        .FontItalic = True
        .Text = "italic, "
        .FontItalic = False
        .FontUnderline = True
        .Text = "underline"
        .FontUnderline = False
        .Text = ", and "
        .TextColor = Color.FromArgb(100, 100, 250)
        .Text = "different "
        .TextColor = Color.FromArgb(250, 100, 100)
        .Text = "colors"
        ' The color is reset to black before the closing period, so later text is not left in the
        ' last sample color.
        .TextColor = Color.FromArgb(0, 0, 0)
        .Paragraph = "."

        Dim PointSize As Integer
        PointSize = .FontSize
        .Text = "This line contains text in "
        ' The loop runs from half to one and a half times the current size in steps of 2. With
        ' Normal's 16pt, it prints sizes 8, 10, and so on up to 24, which is nine runs.
        For i = PointSize / 2 To 3 * PointSize / 2 Step 2
            .FontSize = i
            .Text = "Point " & i & ", "
        Next
        ' The original size is restored before the paragraph ends, so the closing words and later
        ' pages keep Normal's size.
        .FontSize = PointSize
        .Paragraph = "which align correctly at the baseline."

        .NewPage()
        .Styles.Apply("Title")
        .Paragraph = "Bullet Lists"
        .Styles.Apply("Normal")
        sText = "Hanging indents are useful when creating lists, because they make item numbers stick out on the left of the page. "
        .Paragraph = "This is a list created with hanging indents:"

        ' This is the same hanging-indent arithmetic used for the hyperlink items: the left indent
        ' grows by the tab and the first line moves back by it.
        .IndentTab = 500
        .IndentLeft = .IndentLeft + .IndentTab
        .IndentFirst = -.IndentTab

        .Paragraph = "1)" & vbTab & "This is the first item on the list. " & sText & sText
        .Paragraph = "2)" & vbTab & "This is the second item on the list. " & sText & sText
        .Paragraph = "3)" & vbTab & "This is the third item on the list. " & sText & sText
        .Paragraph = "4)" & vbTab & "This is the fourth item on the list. " & sText & sText
        ' Reapplying Normal brings back its 0.5in left indent and drops the hanging first-line
        ' offset.
        .Styles.Apply("Normal")

        .NewPage()
        .Styles.Apply("Title")
        .Paragraph = "Tables"
        .Styles.Apply("Normal")
        .Paragraph = "Tables may be exported to HTML and RTF. The export filters support character and paragraph formatting, borders, as well as Row and Column spanning." & vbCrLf & _
            "** Note: RTF export, paged HTML export, and row spanning are new features in VSPrinter 7.0." & vbCrLf
        ' The paragraph indents and spacing are zeroed before the table starts. The table's own
        ' position comes from its 1in tcIndent.
        .IndentLeft = 0
        .IndentFirst = 0
        .SpaceBefore = 0
        .SpaceAfter = 0
        .StartTable()
        .TableCell(VSPrinter.TableCellSettings.tcIndent, -1, -1, -1, -1) = "1in"
        .TableCell(VSPrinter.TableCellSettings.tcRows, -1, -1, -1, -1) = 5
        .TableCell(VSPrinter.TableCellSettings.tcCols, -1, -1, -1, -1) = 10
        .TableCell(VSPrinter.TableCellSettings.tcRowHeight, -1, -1, -1, -1) = "0.5in"
        .TableCell(VSPrinter.TableCellSettings.tcAlign, -1, -1, -1, -1) = VSPrinter.TextAlignSettings.taCenterTop
        ' Row i gets its number in column i and again in column i + 5, with four colored cells
        ' between them. Across 5 rows this fills a diagonal band that reaches column 10 on row 5.
        For i = 1 To 5
            .TableCell(VSPrinter.TableCellSettings.tcText, i, i, -1, -1) = i
            .TableCell(VSPrinter.TableCellSettings.tcBackColor, i, i + 1, -1, -1) = Color.FromArgb(250, 90, 90)
            .TableCell(VSPrinter.TableCellSettings.tcBackColor, i, i + 2, -1, -1) = Color.FromArgb(90, 250, 90)
            .TableCell(VSPrinter.TableCellSettings.tcBackColor, i, i + 3, -1, -1) = Color.FromArgb(90, 90, 250)
            .TableCell(VSPrinter.TableCellSettings.tcBackColor, i, i + 4, -1, -1) = Color.FromArgb(250, 250, 90)
            .TableCell(VSPrinter.TableCellSettings.tcText, i, i + 5, -1, -1) = i
        Next
        ' The row spans shrink 4, 3, 2 down columns 7 to 9, and the column spans shrink 4, 3, 2
        ' along rows 2 to 4.
        .TableCell(VSPrinter.TableCellSettings.tcRowSpan, 1, 7, -1, -1) = 4
        .TableCell(VSPrinter.TableCellSettings.tcRowSpan, 2, 8, -1, -1) = 3
        .TableCell(VSPrinter.TableCellSettings.tcRowSpan, 3, 9, -1, -1) = 2
        .TableCell(VSPrinter.TableCellSettings.tcColSpan, 2, 1, -1, -1) = 4
        .TableCell(VSPrinter.TableCellSettings.tcColSpan, 3, 2, -1, -1) = 3
        .TableCell(VSPrinter.TableCellSettings.tcColSpan, 4, 3, -1, -1) = 2
        .EndTable()

        .EndDoc()
    End With
End Sub
End Class
