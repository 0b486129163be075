''' <summary>
''' Builds a modal welcome dialog with two headed sections, each a wrapped text label above a
''' button, and opens a web page in the default browser when either button is clicked. Show stacks
''' the controls top to bottom, placing each one from the Top plus Height of the control above it,
''' then fits the form's height to the last button before showing it. Both buttons share one click
''' handler that picks the page by the button's Name, so the Names set in Show must match the Case
''' strings in ButtonClick.
''' </summary>
Public Class Intro
    Private adbutton As Button
    Private hdr_font As New Font("Arial", 14, FontStyle.Bold)
    Private txt_font As New Font("Arial", 12, FontStyle.Regular)

    Sub Show()
        Dim f As New Form
        With f
            .Text = "Welcome"
            .ClientSize = New Size(480, 335)
            .FormBorderStyle = FormBorderStyle.FixedDialog
            .MaximizeBox = False
            .MinimizeBox = False
            .StartPosition = FormStartPosition.CenterParent
        End With

        Dim lbl_site_hdr As New Label
        With lbl_site_hdr
            .Width = f.ClientRectangle.Width
            .Font = hdr_font
            .Text = "Home Page"
            .Left = 10
            .Top = 10
        End With
        f.Controls.Add(lbl_site_hdr)

        Dim lbl_site As New Label
        With lbl_site
            .Font = txt_font
            .Width = f.ClientRectangle.Width - 20
            ' A maximum height of 0 lets AutoSize grow the label downward only, so long text wraps
            ' within 460 pixels (480 minus a 10-pixel margin on each side).
            .MaximumSize = New Size(f.ClientRectangle.Width - 20, 0)
            .AutoSize = True
            .Text = "Click the button below to find updates and more games and applications!"
            .Top = lbl_site_hdr.Top + lbl_site_hdr.Height
            .Left = 10
        End With
        f.Controls.Add(lbl_site)

        Dim b_site As New Button
        With b_site
            .Name = "homesite"
            .Text = "https://gamesite.example"
            .Font = txt_font
            .AutoSize = True
            ' Each Top chains from the control above, so reordering or inserting controls means
            ' updating these expressions.
            .Top = lbl_site.Top + lbl_site.Height
            .Left = 10
        End With
        AddHandler b_site.Click, AddressOf ButtonClick
        f.Controls.Add(b_site)

        Dim lbl_cashback_hdr As New Label
        With lbl_cashback_hdr
            .Width = f.ClientRectangle.Width
            .Font = hdr_font
            .Text = "Support This Game"
            .Top = b_site.Top + b_site.Height + 20
            .Left = 10
        End With
        f.Controls.Add(lbl_cashback_hdr)

        Dim lbl_cashback As New Label
        With lbl_cashback
            .Font = txt_font
            .Width = f.ClientRectangle.Width - 20
            .MaximumSize = New Size(f.ClientRectangle.Width - 20, 0)
            .AutoSize = True
            ' Text starts empty, so these two appends form one sentence, which is why the second
            ' part begins with a space.
            .Text += "Earn money shopping online with the UK's"
            .Text += " leading cashback website! Click the button below to find out more!"
            .Top = lbl_cashback_hdr.Top + lbl_cashback_hdr.Height
            .Left = 10
        End With
        f.Controls.Add(lbl_cashback)

        ' The image is read from a resource found through this class's type, and a missing
        ' resource throws here, before the dialog appears.
        Dim pic As New Bitmap(Me.GetType, "topcashback.png")
        Dim b_cashback As New Button
        With b_cashback
            .Name = "playasia"
            .BackgroundImage = pic
            .Width = pic.Width
            .Height = pic.Height
            ' Integer division centres the image button; for example, a 200-pixel-wide image gives
            ' (480 - 200) \ 2 = 140.
            .Left = (f.ClientSize.Width - b_cashback.Width) \ 2
            .Top = lbl_cashback.Top + lbl_cashback.Height + 10
        End With
        AddHandler b_cashback.Click, AddressOf ButtonClick
        f.Controls.Add(b_cashback)

        ' Only the height changes, so the 480-pixel widths used above still fit.
        f.ClientSize = New Size(480, b_cashback.Top + b_cashback.Height + 10)
        f.ShowDialog()
        ' A form shown modally is not disposed when it closes, and disposing it leaves its
        ' background image alone.
        f.Dispose()
        pic.Dispose()
    End Sub

    Private Function openwebpage(myurl As String) As Boolean
        Dim pi As New ProcessStartInfo()
        pi.FileName = myurl
        pi.UseShellExecute = True
        Process.Start(pi)
        ' Any exception from Process.Start reaches the caller.
        Return True
    End Function

    Private Sub ButtonClick(sender As System.Object, e As System.EventArgs)
        ' Name is read late-bound from Object, and a sender whose Name matches neither case does
        ' nothing.
        Select Case sender.Name
            Case Is = "homesite"
                openwebpage("https://gamesite.example")
            Case Is = "playasia"
                openwebpage("https://www.topcashback.co.uk/ref/REFERRAL_ID")
        End Select
    End Sub

End Class
