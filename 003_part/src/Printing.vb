Option Compare Text
Imports Foxtable
Imports System.Drawing.Printing

Partial Public Module UserCode
	''' <summary>
	''' Prints the charge bill for Vars("Serial"), so the caller sets that first. An optional first
	''' argument that reads as True marks the copy as a reprint. With no argument, Args.Length is 0
	''' and AndAlso skips the CBool, so there is no mark.
	''' </summary>
	Public Function PrintTicket(ByVal ParamArray Args As Object()) As Object
		打印单据("收费单据", Args.Length > 0 AndAlso CBool(Args(0)))
		Return Nothing
	End Function

	''' <summary>
	''' Prints the deposit bill for Vars("Serial") in the same way as the charge bill. Only the
	''' title differs.
	''' </summary>
	Public Function PrintYaJin(ByVal ParamArray Args As Object()) As Object
		打印单据("押金单据", Args.Length > 0 AndAlso CBool(Args(0)))
		Return Nothing
	End Function

	''' <summary>
	''' Args(0) is the grid and Args(1) the title line. Columns that are not visible are left out of
	''' both the header line and every row line.
	''' </summary>
	Public Function PrintTable(ByVal ParamArray Args As Object()) As Object
		Dim t As Table = Args(0)
		Dim lines As New List(Of String) From {CStr(Args(1))}
		Dim cols As New List(Of String)
		Dim line As String = ""
		For Each c As Col In t.Cols
			If c.Visible Then
				cols.Add(c.Name)
				line = line & c.Name & "  "
			End If
		Next
		lines.Add(line)
		For Each r As Row In t.Rows
			line = ""
			For Each c As String In cols
				line = line & r(c) & "  "
			Next
			lines.Add(line)
		Next
		打印文本(lines)
		Return Nothing
	End Function

	' The bill Vars("Serial"): its number, date, room, tenant and payment, one line per detail row and the total.
	Private Sub 打印单据(ByVal title As String, ByVal reprint As Boolean)
		' Every detail row of one bill shares its Serial. The first row supplies the header
		' fields: number, date, room, tenant and payment.
		Dim drs As List(Of Foxtable.DataRow) = DataTables("YF_ChargeDetails").Select("Serial = '" & Vars("Serial") & "'")
		Dim dr As Foxtable.DataRow = drs(0)
		Dim room As Foxtable.DataRow = DataTables("YF_room").Find("ID = " & dr("roomID"))
		Dim floor As Foxtable.DataRow = DataTables("YF_floor").Find("ID = " & room("floorID"))
		Dim rent As Foxtable.DataRow = DataTables("YF_rent").Find("ID = " & dr("rentID"))
		Dim lines As New List(Of String)
		lines.Add(title & IIf(reprint, " (补打)", ""))
		lines.Add("单号: " & dr("Serial") & "    日期: " & Format(dr("addDate"), "yyyy-MM-dd"))
		lines.Add("房间: " & floor("floorName") & " - " & room("roomName") & "    租户: " & rent("custName") & "    付款方式: " & dr("payment"))
		lines.Add("费用  期间  数量  单价  小计  备注")
		For Each r As Foxtable.DataRow In drs
			lines.Add(r("freeName") & "  " & Format(r("Startdate"), "yyyy-MM-dd") & "~" & Format(r("Enddate"), "yyyy-MM-dd") & "  " & r("shuliang") & "  " & r("price") & "  " & r("xiaoji") & "  " & r("beizhu"))
		Next
		' The total reuses the same Serial filter as the detail lines, so it equals the sum of
		' their xiaoji values.
		lines.Add("合计: " & DataTables("YF_ChargeDetails").Compute("sum(xiaoji)", "Serial = '" & Vars("Serial") & "'") & " 元")
		打印文本(lines)
	End Sub

	' Page size, margins (mm), orientation, printer and preview come from YF_billSetting; no printer name keeps the default printer.
	Private Sub 打印文本(ByVal lines As List(Of String))
		Dim doc As New PrintDocument
		' Sizes are stored in millimetres, but PaperSize and Margins take hundredths of an inch.
		' For example, a width of 210 gives 210 / 25.4 * 100 = 826.77, which CInt rounds to 827.
		Dim mm = Function(item As String) CInt(Val(查询设置(item)) / 25.4 * 100)
		Dim f As New Font("Noto Sans CJK SC", 10)
		' i lives outside the handler, so each PrintPage call resumes at the first line not yet
		' drawn.
		Dim i As Integer = 0
		If 查询设置("PrinterName") <> "" Then doc.PrinterSettings.PrinterName = 查询设置("PrinterName")
		doc.DefaultPageSettings.PaperSize = New PaperSize(查询设置("PaperSize"), mm("Width"), mm("Height"))
		doc.DefaultPageSettings.Margins = New Margins(mm("LeftMargin"), mm("RightMargin"), mm("TopMargin"), mm("BottomMargin"))
		doc.DefaultPageSettings.Landscape = CBool(查询设置("Landscape"))
		AddHandler doc.PrintPage, Sub(sender As Object, e As PrintPageEventArgs)
			Dim y As Single = e.MarginBounds.Top
			' A line is drawn only if its full height still fits above the bottom margin. Whatever
			' is left over sets HasMorePages, which makes the print call the handler again for the
			' next page.
			Do While i < lines.Count AndAlso y + f.GetHeight(e.Graphics) <= e.MarginBounds.Bottom
				e.Graphics.DrawString(lines(i), f, Brushes.Black, e.MarginBounds.Left, y)
				y = y + f.GetHeight(e.Graphics)
				i = i + 1
			Loop
			e.HasMorePages = i < lines.Count
		End Sub
		' When opToprint is on, a preview dialog is shown instead of printing straight to the
		' printer.
		If CBool(查询设置("opToprint")) Then
			Dim dlg As New PrintPreviewDialog
			dlg.Document = doc
			dlg.ShowDialog()
		Else
			doc.Print()
		End If
	End Sub
End Module
