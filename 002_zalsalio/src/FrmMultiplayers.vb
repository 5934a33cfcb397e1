''' <summary>
''' Lists the multipliers that the main window counts: in Naval Logger each callsign of a
''' 10-point QSO with the message it gave (FcnMultiPlayers), in Naval Logger SWL the callsign and
''' naval id pairs that FcnCountSWLMultiplayers collects.
''' </summary>
Public Class FrmMultiplayers
    Inherits Form

    Friend WithEvents DataGridView1 As DataGridView

    Public Sub New()
        DataGridView1 = New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
        Controls.Add(DataGridView1)
        Text = "Multipliers"
        Size = New Size(400, 500)
        StartPosition = FormStartPosition.CenterParent
    End Sub

    Private Sub FrmMultiplayers_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim tbl As New DataTable
        tbl.Columns.Add("Callsign")
        tbl.Columns.Add("Message")

        If strDatabase = "Naval Logger SWL.mdb" Then
            FcnCountSWLMultiplayers()
            For Each multiplier As clsMultiplayers In Multiplayers
                tbl.Rows.Add(multiplier.Callsign, multiplier.Navalid)
            Next
        Else
            Dim conn As IDbConnection = CreateConnection(strConnectCommand)
            conn.Open()
            Dim rs As IDataReader = ExecuteReader("SELECT qCallsign, MIN(qMsgIn) AS qMsg FROM qsos WHERE qPoints = 10 GROUP BY qCallsign", conn)
            While rs.Read()
                tbl.Rows.Add(GetValueOrDefault(Of String)(rs, "qCallsign"), GetValueOrDefault(Of String)(rs, "qMsg"))
            End While
            rs.Close()
            conn.Close()
        End If

        DataGridView1.DataSource = tbl
    End Sub

End Class
