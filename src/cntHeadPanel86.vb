Namespace cntHeadPanel86
    ''' <summary>ヘッダー：0 タイトル、1 会社名、2 バージョン、3～10 店舗・端末・担当者等、11 プリンター</summary>
    Public Class cntHeadPanel86
        Inherits UserControl

        Public mcntHP_NAME(11) As String
        Private mlbl(11) As Label

        Public Sub New()
            Dock = DockStyle.Top
            Height = 90
            BackColor = Color.SteelBlue
            ForeColor = Color.White
            ' Labels 3 to 10 run left to right in one row at y 64 without wrapping, and AutoSize
            ' lets the row grow with their text.
            Dim flp As New FlowLayoutPanel With {.Location = New Point(4, 64), .AutoSize = True, .WrapContents = False}
            For intI As Integer = 0 To 11
                mlbl(intI) = New Label With {.AutoSize = True, .Margin = New Padding(2, 0, 6, 0)}
                If intI >= 3 AndAlso intI <= 10 Then flp.Controls.Add(mlbl(intI)) Else Controls.Add(mlbl(intI))
            Next
            Controls.Add(flp)
            With mlbl(0)
                ' The title turns AutoSize off so it can span the full width and centre its text.
                .AutoSize = False
                .TextAlign = ContentAlignment.MiddleCenter
                .Font = New Font(Font.FontFamily, 16, FontStyle.Bold)
            End With
            mlbl(1).Location = New Point(6, 6)
            mcntHP_Init()
        End Sub

        Public Sub mcntHP_Init()
            For intI As Integer = 0 To 11
                mcntHP_NAME(intI) = ""
            Next
            mcntHP_Disp()
        End Sub

        Public Sub mcntHP_Disp()
            For intI As Integer = 0 To 11
                mlbl(intI).Text = mcntHP_NAME(intI)
            Next
            ' Layout runs again after the text changes, because the right-aligned labels size
            ' themselves to their text.
            sub配置()
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            sub配置()
        End Sub

        '右寄せ項目とタイトルの配置
        Private Sub sub配置()
            ' A resize can fire in the constructor before the labels exist; label 11 is created
            ' last, so this check covers all of them.
            If mlbl(11) Is Nothing Then Exit Sub
            mlbl(0).SetBounds(0, 22, Width, 36)
            ' Label 2 is right-aligned 8 pixels from the edge: with a width of 800 and a label
            ' width of 100, it sits at x 692.
            mlbl(2).Location = New Point(Width - mlbl(2).Width - 8, 6)
            mlbl(11).Location = New Point(Width - mlbl(11).Width - 8, 64)
        End Sub
    End Class
End Namespace
