' Draws one configured text label onto a caller's Graphics and returns that same Graphics.
' FcnReadStyle looks up the fonts row named by IndexName to get the font, size, bold and italic
' flags, colour, position and enable flag. It then measures the text and draws it either centred
' across intImgWidth or centred on the stored point. Set intImgWidth before calling, or horizontal
' centring uses 0.
Imports System.Drawing

Public Class ClsStyle
    Public intImgWidth As Integer
    Function FcnReadStyle(IndexName As String, strText As String, g As Graphics) As Graphics

        Dim cn As IDbConnection = CreateConnection(strConnectCommand)
        Dim strContestname As String = ""
        Dim lEnable As Boolean
        Dim x, y As Integer
        Dim fontcolor As Color
        Dim objSolidBrush As SolidBrush
        Dim lBold, lItallic As Boolean
        Dim strFont As String = ""
        lBold = False
        lItallic = False

        cn.Open()
        Dim reader As IDataReader = ExecuteReader("Select * From fonts where Indexname='" & Replace(IndexName, "'", "''") & "'", cn)

        Dim intfontsize As Integer
        Try
            If reader.Read Then
                strFont = GetValueOrDefault(Of String)(reader, "FontName")
                intfontsize = GetValueOrDefault(Of Integer)(reader, "FontSize")
                lBold = GetValueOrDefault(Of Boolean)(reader, "Bold")
                lItallic = GetValueOrDefault(Of Boolean)(reader, "Italic")

                lEnable = GetValueOrDefault(Of Boolean)(reader, "Enable")
                ' The colour is stored as hexadecimal text and parsed base 16 into an ARGB
                ' integer. For example, "FF000000" becomes opaque black.
                fontcolor = Color.FromArgb(Convert.ToInt32(GetValueOrDefault(Of String)(reader, "Color"), 16))
                x = GetValueOrDefault(Of Integer)(reader, "x")
                y = GetValueOrDefault(Of Integer)(reader, "y")

                strContestname = GetValueOrDefault(Of String)(reader, "Contestname")

            End If
        Finally
            reader.Close()
            cn.Close()
        End Try
        Dim boldStyle As FontStyle = FontStyle.Regular
        Dim italicStyle As FontStyle = FontStyle.Regular
        objSolidBrush = New SolidBrush(fontcolor)
        If lBold Then
            boldStyle = FontStyle.Bold
        End If
        If lItallic Then
            italicStyle = FontStyle.Italic
        End If

        ' For this entry the caller's text is replaced by the row's Contestname.
        If IndexName = "ContestName" Then
            strText = strContestname
        End If

        ' A name with no row leaves Enable off, and with it the font size 0: nothing is measured
        ' or drawn.
        If lEnable Then
            Dim textSize As SizeF
            Dim objFont As New Font(strFont, intfontsize, boldStyle Or italicStyle)

            textSize = g.MeasureString(strText, objFont)

            ' An x of 0 means centre horizontally: width 800 and text 200 wide give x = 300, with
            ' y left as stored. Otherwise (x, y) is the text's centre: x = 400 with text 200 wide
            ' gives 300.
            If x = 0 Then
                x = (intImgWidth - textSize.Width) / 2
            Else
                x = x - CInt(textSize.Width / 2)
                y = y - CInt(textSize.Height / 2)
            End If

            g.DrawString(strText, objFont, objSolidBrush, x, y)
            objFont.Dispose()
        End If
        ' The brush is created whether or not anything is drawn, so it is disposed here on both
        ' paths.
        objSolidBrush.Dispose()

        Return g

    End Function

End Class
