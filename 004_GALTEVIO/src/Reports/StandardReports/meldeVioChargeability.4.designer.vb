Namespace Reports.StandardReports
Partial Public Class meldeVioChargeability
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Private Sub InitializeComponentPart4()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(meldeVioChargeability))
        Me.TextBox42.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox42.Height = 0.3!
        Me.TextBox42.Left = 9.692!
        Me.TextBox42.Name = "TextBox42"
        Me.TextBox42.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox42.Tag = "heading"
        Me.TextBox42.Text = "Actual"
        Me.TextBox42.Top = 0.316!
        Me.TextBox42.Width = 0.4540002!
        '
        'TextBox43
        '
        Me.TextBox43.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox43.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox43.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox43.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox43.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox43.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox43.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox43.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox43.Height = 0.3!
        Me.TextBox43.Left = 10.149!
        Me.TextBox43.Name = "TextBox43"
        Me.TextBox43.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox43.Tag = "heading"
        Me.TextBox43.Text = "Plan"
        Me.TextBox43.Top = 0.316!
        Me.TextBox43.Width = 0.4540002!
        '
        'TextBox44
        '
        Me.TextBox44.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox44.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox44.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox44.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox44.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox44.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox44.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox44.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox44.Height = 0.302!
        Me.TextBox44.Left = 10.603!
        Me.TextBox44.Name = "TextBox44"
        Me.TextBox44.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox44.Tag = "heading"
        Me.TextBox44.Text = "% of Plan"
        Me.TextBox44.Top = 0.314!
        Me.TextBox44.Width = 0.4540002!
        '
        'TextBox45
        '
        Me.TextBox45.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox45.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox45.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox45.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox45.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox45.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox45.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox45.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox45.Height = 0.302!
        Me.TextBox45.Left = 11.057!
        Me.TextBox45.Name = "TextBox45"
        Me.TextBox45.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox45.Tag = "heading"
        Me.TextBox45.Text = "% of Total"
        Me.TextBox45.Top = 0.314!
        Me.TextBox45.Width = 0.4540002!
        '
        'TextBox46
        '
        Me.TextBox46.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox46.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox46.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox46.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox46.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox46.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox46.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox46.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox46.Height = 0.302!
        Me.TextBox46.Left = 11.511!
        Me.TextBox46.Name = "TextBox46"
        Me.TextBox46.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox46.Tag = "heading"
        Me.TextBox46.Text = "Vari ance"
        Me.TextBox46.Top = 0.314!
        Me.TextBox46.Width = 0.4540002!
        '
        'TextBox47
        '
        Me.TextBox47.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox47.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox47.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox47.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox47.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox47.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox47.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox47.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox47.Height = 0.3!
        Me.TextBox47.Left = 11.965!
        Me.TextBox47.Name = "TextBox47"
        Me.TextBox47.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox47.Tag = "heading"
        Me.TextBox47.Text = "Actual"
        Me.TextBox47.Top = 0.316!
        Me.TextBox47.Width = 0.4540002!
        '
        'TextBox48
        '
        Me.TextBox48.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox48.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox48.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox48.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox48.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox48.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox48.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox48.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox48.Height = 0.3!
        Me.TextBox48.Left = 12.419!
        Me.TextBox48.Name = "TextBox48"
        Me.TextBox48.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox48.Tag = "heading"
        Me.TextBox48.Text = "Plan"
        Me.TextBox48.Top = 0.318!
        Me.TextBox48.Width = 0.4540002!
        '
        'TextBox49
        '
        Me.TextBox49.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox49.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox49.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox49.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox49.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox49.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox49.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox49.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox49.Height = 0.3!
        Me.TextBox49.Left = 12.873!
        Me.TextBox49.Name = "TextBox49"
        Me.TextBox49.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox49.Tag = "heading"
        Me.TextBox49.Text = "% of Plan"
        Me.TextBox49.Top = 0.318!
        Me.TextBox49.Width = 0.4540002!
        '
        'TextBox50
        '
        Me.TextBox50.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox50.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox50.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox50.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox50.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox50.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox50.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox50.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox50.Height = 0.3!
        Me.TextBox50.Left = 13.327!
        Me.TextBox50.Name = "TextBox50"
        Me.TextBox50.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox50.Tag = "heading"
        Me.TextBox50.Text = "% of Total"
        Me.TextBox50.Top = 0.318!
        Me.TextBox50.Width = 0.4540002!
        '
        'TextBox51
        '
        Me.TextBox51.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox51.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox51.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox51.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox51.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox51.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox51.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox51.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox51.Height = 0.3!
        Me.TextBox51.Left = 13.77212!
        Me.TextBox51.Name = "TextBox51"
        Me.TextBox51.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox51.Tag = "heading"
        Me.TextBox51.Text = "Actual"
        Me.TextBox51.Top = 0.316!
        Me.TextBox51.Width = 0.4540002!
        '
        'TextBox52
        '
        Me.TextBox52.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox52.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox52.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox52.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox52.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox52.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox52.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox52.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox52.Height = 0.3!
        Me.TextBox52.Left = 14.236!
        Me.TextBox52.Name = "TextBox52"
        Me.TextBox52.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox52.Tag = "heading"
        Me.TextBox52.Text = "Plan"
        Me.TextBox52.Top = 0.314!
        Me.TextBox52.Width = 0.4540002!
        '
        'TextBox53
        '
        Me.TextBox53.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox53.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox53.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox53.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox53.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox53.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox53.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox53.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox53.Height = 0.3!
        Me.TextBox53.Left = 14.69!
        Me.TextBox53.Name = "TextBox53"
        Me.TextBox53.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox53.Tag = "heading"
        Me.TextBox53.Text = "% of Plan"
        Me.TextBox53.Top = 0.314!
        Me.TextBox53.Width = 0.4540002!
        '
        'txtNonbillableCustomerID1_2
        '
        Me.txtNonbillableCustomerID1_2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtNonbillableCustomerID1_2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNonbillableCustomerID1_2.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtNonbillableCustomerID1_2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNonbillableCustomerID1_2.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtNonbillableCustomerID1_2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNonbillableCustomerID1_2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtNonbillableCustomerID1_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNonbillableCustomerID1_2.Height = 0.3!
        Me.txtNonbillableCustomerID1_2.Left = 15.598!
        Me.txtNonbillableCustomerID1_2.Name = "txtNonbillableCustomerID1_2"
        Me.txtNonbillableCustomerID1_2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.txtNonbillableCustomerID1_2.Tag = "heading"
        Me.txtNonbillableCustomerID1_2.Text = Nothing
        Me.txtNonbillableCustomerID1_2.Top = 0.316!
        Me.txtNonbillableCustomerID1_2.Width = 0.4540002!
        '
        'txtNonbillableCustomerID2_2
        '
        Me.txtNonbillableCustomerID2_2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtNonbillableCustomerID2_2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNonbillableCustomerID2_2.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtNonbillableCustomerID2_2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNonbillableCustomerID2_2.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtNonbillableCustomerID2_2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNonbillableCustomerID2_2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtNonbillableCustomerID2_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNonbillableCustomerID2_2.Height = 0.3!
        Me.txtNonbillableCustomerID2_2.Left = 16.052!
        Me.txtNonbillableCustomerID2_2.Name = "txtNonbillableCustomerID2_2"
        Me.txtNonbillableCustomerID2_2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.txtNonbillableCustomerID2_2.Tag = "heading"
        Me.txtNonbillableCustomerID2_2.Text = Nothing
        Me.txtNonbillableCustomerID2_2.Top = 0.316!
        Me.txtNonbillableCustomerID2_2.Width = 0.4540002!
        '
        'txtNonbillableCustomerID3_2
        '
        Me.txtNonbillableCustomerID3_2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtNonbillableCustomerID3_2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNonbillableCustomerID3_2.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtNonbillableCustomerID3_2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNonbillableCustomerID3_2.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtNonbillableCustomerID3_2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNonbillableCustomerID3_2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtNonbillableCustomerID3_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNonbillableCustomerID3_2.Height = 0.3!
        Me.txtNonbillableCustomerID3_2.Left = 16.506!
        Me.txtNonbillableCustomerID3_2.Name = "txtNonbillableCustomerID3_2"
        Me.txtNonbillableCustomerID3_2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.txtNonbillableCustomerID3_2.Tag = "heading"
        Me.txtNonbillableCustomerID3_2.Text = Nothing
        Me.txtNonbillableCustomerID3_2.Top = 0.316!
        Me.txtNonbillableCustomerID3_2.Width = 0.4540002!
        '
        'txtNonbillableCustomerID4_2
        '
        Me.txtNonbillableCustomerID4_2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtNonbillableCustomerID4_2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNonbillableCustomerID4_2.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtNonbillableCustomerID4_2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNonbillableCustomerID4_2.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtNonbillableCustomerID4_2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNonbillableCustomerID4_2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtNonbillableCustomerID4_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNonbillableCustomerID4_2.Height = 0.3!
        Me.txtNonbillableCustomerID4_2.Left = 16.96!
        Me.txtNonbillableCustomerID4_2.Name = "txtNonbillableCustomerID4_2"
        Me.txtNonbillableCustomerID4_2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.txtNonbillableCustomerID4_2.Tag = "heading"
        Me.txtNonbillableCustomerID4_2.Text = Nothing
        Me.txtNonbillableCustomerID4_2.Top = 0.316!
        Me.txtNonbillableCustomerID4_2.Width = 0.4540002!
        '
        'txtNonbillableCustomerID5_2
        '
        Me.txtNonbillableCustomerID5_2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtNonbillableCustomerID5_2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNonbillableCustomerID5_2.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtNonbillableCustomerID5_2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNonbillableCustomerID5_2.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtNonbillableCustomerID5_2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNonbillableCustomerID5_2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtNonbillableCustomerID5_2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNonbillableCustomerID5_2.Height = 0.3!
        Me.txtNonbillableCustomerID5_2.Left = 17.414!
        Me.txtNonbillableCustomerID5_2.Name = "txtNonbillableCustomerID5_2"
        Me.txtNonbillableCustomerID5_2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.txtNonbillableCustomerID5_2.Tag = "heading"
        Me.txtNonbillableCustomerID5_2.Text = Nothing
        Me.txtNonbillableCustomerID5_2.Top = 0.316!
        Me.txtNonbillableCustomerID5_2.Width = 0.4540002!
        '
        'TextBox59
        '
        Me.TextBox59.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox59.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox59.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox59.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox59.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox59.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox59.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox59.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox59.Height = 0.3!
        Me.TextBox59.Left = 17.868!
        Me.TextBox59.Name = "TextBox59"
        Me.TextBox59.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox59.Tag = "heading"
        Me.TextBox59.Text = "Total"
        Me.TextBox59.Top = 0.316!
        Me.TextBox59.Width = 0.4540002!
        '
        'TextBox36
        '
        Me.TextBox36.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox36.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox36.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox36.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox36.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox36.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox36.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox36.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox36.Height = 0.3!
        Me.TextBox36.Left = 6.682!
        Me.TextBox36.Name = "TextBox36"
        Me.TextBox36.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox36.Tag = "heading"
        Me.TextBox36.Text = "% Tot Alloc"
        Me.TextBox36.Top = 0.316!
        Me.TextBox36.Width = 0.43!
        '
        'TextBox37
        '
        Me.TextBox37.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox37.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox37.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox37.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox37.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox37.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox37.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox37.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox37.Height = 0.3!
        Me.TextBox37.Left = 15.144!
        Me.TextBox37.Name = "TextBox37"
        Me.TextBox37.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox37.Tag = "heading"
        Me.TextBox37.Text = "% Tot Alloc"
        Me.TextBox37.Top = 0.316!
        Me.TextBox37.Width = 0.4540002!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'ghOffice
        '
        Me.ghOffice.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox2})
        Me.ghOffice.DataField = "OfficeKey"
        Me.ghOffice.Height = 0.302!
        Me.ghOffice.Name = "ghOffice"
        Me.ghOffice.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
        '
        'TextBox2
        '
        Me.TextBox2.DataField = "OfficeName"
        Me.TextBox2.Height = 0.15625!
        Me.TextBox2.Left = 0.0!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox2.Text = Nothing
        Me.TextBox2.Top = 0.0!
        Me.TextBox2.Width = 3.242!
        '
        'gfOffice
        '
        Me.gfOffice.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.O_CHActual, Me.O_CHPlan, Me.txtCHPercOfPlan_O, Me.txtCHPercTotal_O, Me.O_NCHActual, Me.O_NCPlan, Me.txtNCHPercPlan_O, Me.O_TotActual, Me.txtNCHPercTotal_O, Me.O_TotPlan, Me.txtPercTot_O, Me.Line2, Me.TextBox74, Me.TextBox77, Me.txtPercTotAlloc_O})
        Me.gfOffice.Height = 0.262!
        Me.gfOffice.Name = "gfOffice"
        '
        'O_CHActual
        '
        Me.O_CHActual.DataField = "CurHoursBillable"
        Me.O_CHActual.Height = 0.15625!
        Me.O_CHActual.Left = 1.51!
        Me.O_CHActual.Name = "O_CHActual"
        Me.O_CHActual.OutputFormat = resources.GetString("O_CHActual.OutputFormat")
        Me.O_CHActual.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.O_CHActual.SummaryGroup = "ghOffice"
        Me.O_CHActual.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.Subtotal
        Me.O_CHActual.Text = Nothing
        Me.O_CHActual.Top = 0.062!
        Me.O_CHActual.Width = 0.43!
        '
        'O_CHPlan
        '
        Me.O_CHPlan.DataField = "CurHoursPlanBillable"
        Me.O_CHPlan.Height = 0.15625!
        Me.O_CHPlan.Left = 1.95!
        Me.O_CHPlan.Name = "O_CHPlan"
        Me.O_CHPlan.OutputFormat = resources.GetString("O_CHPlan.OutputFormat")
        Me.O_CHPlan.Style = "text-align: right"
        Me.O_CHPlan.SummaryGroup = "ghOffice"
        Me.O_CHPlan.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.Subtotal
        Me.O_CHPlan.Text = Nothing
        Me.O_CHPlan.Top = 0.062!
        Me.O_CHPlan.Width = 0.43!
        '
        'txtCHPercOfPlan_O
        '
        Me.txtCHPercOfPlan_O.Height = 0.15625!
        Me.txtCHPercOfPlan_O.Left = 2.38!
        Me.txtCHPercOfPlan_O.Name = "txtCHPercOfPlan_O"
        Me.txtCHPercOfPlan_O.OutputFormat = resources.GetString("txtCHPercOfPlan_O.OutputFormat")
        Me.txtCHPercOfPlan_O.Style = "text-align: right"
        Me.txtCHPercOfPlan_O.Text = Nothing
        Me.txtCHPercOfPlan_O.Top = 0.062!
        Me.txtCHPercOfPlan_O.Width = 0.43!
        '
        'txtCHPercTotal_O
        '
        Me.txtCHPercTotal_O.Height = 0.15625!
        Me.txtCHPercTotal_O.Left = 2.81!
        Me.txtCHPercTotal_O.Name = "txtCHPercTotal_O"
        Me.txtCHPercTotal_O.OutputFormat = resources.GetString("txtCHPercTotal_O.OutputFormat")
        Me.txtCHPercTotal_O.Style = "text-align: right"
        Me.txtCHPercTotal_O.Text = Nothing
        Me.txtCHPercTotal_O.Top = 0.062!
        Me.txtCHPercTotal_O.Width = 0.43!
        '
        'O_NCHActual
        '
        Me.O_NCHActual.Height = 0.15625!
        Me.O_NCHActual.Left = 3.671!
        Me.O_NCHActual.Name = "O_NCHActual"
        Me.O_NCHActual.OutputFormat = resources.GetString("O_NCHActual.OutputFormat")
        Me.O_NCHActual.Style = "text-align: right"
        Me.O_NCHActual.Text = Nothing
        Me.O_NCHActual.Top = 0.062!
        Me.O_NCHActual.Width = 0.43!
        '
        'O_NCPlan
        '
        Me.O_NCPlan.DataField = "=CurHoursTotal - CurHoursBillable"
        Me.O_NCPlan.Height = 0.15625!
        Me.O_NCPlan.Left = 4.101!
        Me.O_NCPlan.Name = "O_NCPlan"
        Me.O_NCPlan.OutputFormat = resources.GetString("O_NCPlan.OutputFormat")
        Me.O_NCPlan.Style = "text-align: right"
        Me.O_NCPlan.SummaryGroup = "ghOffice"
        Me.O_NCPlan.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.Subtotal
        Me.O_NCPlan.Text = Nothing
        Me.O_NCPlan.Top = 0.062!
        Me.O_NCPlan.Width = 0.43!
        '
        'txtNCHPercPlan_O
        '
        Me.txtNCHPercPlan_O.Height = 0.15625!
        Me.txtNCHPercPlan_O.Left = 4.531!
        Me.txtNCHPercPlan_O.Name = "txtNCHPercPlan_O"
        Me.txtNCHPercPlan_O.OutputFormat = resources.GetString("txtNCHPercPlan_O.OutputFormat")
        Me.txtNCHPercPlan_O.Style = "text-align: right"
        Me.txtNCHPercPlan_O.Text = Nothing
        Me.txtNCHPercPlan_O.Top = 0.062!
        Me.txtNCHPercPlan_O.Width = 0.43!
        '
        'O_TotActual
        '
        Me.O_TotActual.DataField = "CurHoursTotal"
        Me.O_TotActual.Height = 0.15625!
        Me.O_TotActual.Left = 5.392!
        Me.O_TotActual.Name = "O_TotActual"
        Me.O_TotActual.OutputFormat = resources.GetString("O_TotActual.OutputFormat")
        Me.O_TotActual.Style = "text-align: right"
        Me.O_TotActual.SummaryGroup = "ghOffice"
        Me.O_TotActual.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.Subtotal
        Me.O_TotActual.Text = Nothing
        Me.O_TotActual.Top = 0.062!
        Me.O_TotActual.Width = 0.43!
        '
        'txtNCHPercTotal_O
        '
        Me.txtNCHPercTotal_O.DataField = "HoursPlanAvailable"
        Me.txtNCHPercTotal_O.Height = 0.15625!
        Me.txtNCHPercTotal_O.Left = 4.962!
        Me.txtNCHPercTotal_O.Name = "txtNCHPercTotal_O"
        Me.txtNCHPercTotal_O.OutputFormat = resources.GetString("txtNCHPercTotal_O.OutputFormat")
        Me.txtNCHPercTotal_O.Style = "text-align: right"
        Me.txtNCHPercTotal_O.SummaryGroup = "ghOffice"
        Me.txtNCHPercTotal_O.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.Subtotal
        Me.txtNCHPercTotal_O.Text = Nothing
        Me.txtNCHPercTotal_O.Top = 0.062!
        Me.txtNCHPercTotal_O.Width = 0.43!
        '
        'O_TotPlan
        '
        Me.O_TotPlan.DataField = "CurHoursPlanAvailable"
        Me.O_TotPlan.Height = 0.15625!
        Me.O_TotPlan.Left = 5.822001!
        Me.O_TotPlan.Name = "O_TotPlan"
        Me.O_TotPlan.OutputFormat = resources.GetString("O_TotPlan.OutputFormat")
        Me.O_TotPlan.Style = "text-align: right"
        Me.O_TotPlan.SummaryGroup = "ghOffice"
        Me.O_TotPlan.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.Subtotal
        Me.O_TotPlan.Text = Nothing
        Me.O_TotPlan.Top = 0.062!
        Me.O_TotPlan.Width = 0.43!
        '
        'txtPercTot_O
        '
        Me.txtPercTot_O.Height = 0.15625!
        Me.txtPercTot_O.Left = 6.252!
        Me.txtPercTot_O.Name = "txtPercTot_O"
        Me.txtPercTot_O.OutputFormat = resources.GetString("txtPercTot_O.OutputFormat")
        Me.txtPercTot_O.Style = "text-align: right"
        Me.txtPercTot_O.Text = Nothing
        Me.txtPercTot_O.Top = 0.062!
        Me.txtPercTot_O.Width = 0.43!
        '
        'Line2
        '
        Me.Line2.Height = 2.980232E-08!
        Me.Line2.Left = 1.521!
        Me.Line2.LineWeight = 1.0!
        Me.Line2.Name = "Line2"
        Me.Line2.Top = 0.0!
        Me.Line2.Width = 17.42274!
        Me.Line2.X1 = 1.521!
        Me.Line2.X2 = 18.94374!
        Me.Line2.Y1 = 0.0!
        Me.Line2.Y2 = 2.980232E-08!
        '
        'TextBox74
        '
        Me.TextBox74.DataField = "CurCHVariance"
        Me.TextBox74.Height = 0.15625!
        Me.TextBox74.Left = 3.242!
        Me.TextBox74.Name = "TextBox74"
        Me.TextBox74.OutputFormat = resources.GetString("TextBox74.OutputFormat")
        Me.TextBox74.Style = "text-align: right"
        Me.TextBox74.SummaryGroup = "ghOffice"
        Me.TextBox74.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.Subtotal
        Me.TextBox74.Text = Nothing
        Me.TextBox74.Top = 0.062!
        Me.TextBox74.Width = 0.43!
        '
        'TextBox77
        '
        Me.TextBox77.DataField = "=""Subtotal for: "" + OfficeName"
        Me.TextBox77.Height = 0.15625!
        Me.TextBox77.Left = 0.0!
        Me.TextBox77.Name = "TextBox77"
        Me.TextBox77.Style = "font-style: italic; text-align: left; ddo-char-set: 1"
        Me.TextBox77.Text = Nothing
        Me.TextBox77.Top = 0.062!
        Me.TextBox77.Width = 1.51!
        '
        'txtPercTotAlloc_O
        '
        Me.txtPercTotAlloc_O.Height = 0.16!
        Me.txtPercTotAlloc_O.Left = 6.682!
        Me.txtPercTotAlloc_O.Name = "txtPercTotAlloc_O"
        Me.txtPercTotAlloc_O.OutputFormat = resources.GetString("txtPercTotAlloc_O.OutputFormat")
        Me.txtPercTotAlloc_O.Style = "text-align: right"
        Me.txtPercTotAlloc_O.Text = Nothing
        Me.txtPercTotAlloc_O.Top = 0.062!
        Me.txtPercTotAlloc_O.Width = 0.4300003!
        '
        'ghDepartment
        '
        Me.ghDepartment.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox1})
        Me.ghDepartment.DataField = "DepartmentKey"
        Me.ghDepartment.Height = 0.1875!
        Me.ghDepartment.Name = "ghDepartment"
        Me.ghDepartment.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
        '
        'TextBox1
        '
        Me.TextBox1.DataField = "DepartmentName"
        Me.TextBox1.Height = 0.15625!
        Me.TextBox1.Left = 0.0!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox1.Text = Nothing
        Me.TextBox1.Top = 0.0!
        Me.TextBox1.Width = 3.242!
        '
        'gfDepartment
        '
        Me.gfDepartment.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.D_CHActual, Me.D_CHPlan, Me.txtCHPercOfPlan_D, Me.txtCHPercTotal_D, Me.D_NCHActual, Me.D_NCPlan, Me.txtNCHPercPlan_D, Me.txtNCHPercTotal_D, Me.D_TotActual, Me.D_TotPlan, Me.txtPercTot_D, Me.Line1, Me.TextBox73, Me.TextBox76, Me.TextBox20, Me.TextBox21, Me.TextBox22, Me.TextBox23, Me.TextBox24, Me.TextBox25, Me.D_CHActual2, Me.D_CHPlan2, Me.txtCHPercOfPlan_D2, Me.txtCHPercTotal_D2, Me.TextBox100, Me.D_NCHActual2, Me.D_NCPlan2, Me.txtNCHPercPlan_D2, Me.txtNCHPercTotal_D2, Me.D_TotActual2, Me.D_TotPlan2, Me.txtPercTot_D2, Me.TextBox108, Me.TextBox109, Me.TextBox110, Me.TextBox111, Me.TextBox112, Me.TextBox113, Me.txtPercTotAlloc_D, Me.txtPercTotAlloc_D2})
        Me.gfDepartment.Height = 0.2916667!
        Me.gfDepartment.Name = "gfDepartment"
        '
        'D_CHActual
        '
        Me.D_CHActual.DataField = "CurHoursBillable"
        Me.D_CHActual.Height = 0.15625!
        Me.D_CHActual.Left = 1.51!
        Me.D_CHActual.Name = "D_CHActual"
        Me.D_CHActual.OutputFormat = resources.GetString("D_CHActual.OutputFormat")
        Me.D_CHActual.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.D_CHActual.SummaryGroup = "ghDepartment"
        Me.D_CHActual.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.Subtotal
        Me.D_CHActual.Text = Nothing
        Me.D_CHActual.Top = 0.06!
        Me.D_CHActual.Width = 0.43!
        '
        'D_CHPlan
        '
        Me.D_CHPlan.DataField = "CurHoursPlanBillable"
        Me.D_CHPlan.Height = 0.15625!
        Me.D_CHPlan.Left = 1.94!
        Me.D_CHPlan.Name = "D_CHPlan"
        Me.D_CHPlan.OutputFormat = resources.GetString("D_CHPlan.OutputFormat")
        Me.D_CHPlan.Style = "text-align: right"
        Me.D_CHPlan.SummaryGroup = "ghDepartment"
        Me.D_CHPlan.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.Subtotal
        Me.D_CHPlan.Text = Nothing
        Me.D_CHPlan.Top = 0.062!
        Me.D_CHPlan.Width = 0.43!
        '
        'txtCHPercOfPlan_D
        '
        Me.txtCHPercOfPlan_D.Height = 0.15625!
        Me.txtCHPercOfPlan_D.Left = 2.37!
        Me.txtCHPercOfPlan_D.Name = "txtCHPercOfPlan_D"
        Me.txtCHPercOfPlan_D.OutputFormat = resources.GetString("txtCHPercOfPlan_D.OutputFormat")
        Me.txtCHPercOfPlan_D.Style = "text-align: right"
        Me.txtCHPercOfPlan_D.Text = Nothing
        Me.txtCHPercOfPlan_D.Top = 0.062!
        Me.txtCHPercOfPlan_D.Width = 0.43!
        '
        'txtCHPercTotal_D
        '
        Me.txtCHPercTotal_D.Height = 0.15625!
        Me.txtCHPercTotal_D.Left = 2.801!
        Me.txtCHPercTotal_D.Name = "txtCHPercTotal_D"
        Me.txtCHPercTotal_D.OutputFormat = resources.GetString("txtCHPercTotal_D.OutputFormat")
        Me.txtCHPercTotal_D.Style = "text-align: right"
        Me.txtCHPercTotal_D.Text = Nothing
        Me.txtCHPercTotal_D.Top = 0.062!
        Me.txtCHPercTotal_D.Width = 0.43!
        '
        'D_NCHActual
        '
        Me.D_NCHActual.Height = 0.15625!
        Me.D_NCHActual.Left = 3.661!
        Me.D_NCHActual.Name = "D_NCHActual"
        Me.D_NCHActual.OutputFormat = resources.GetString("D_NCHActual.OutputFormat")
    End Sub


End Class
End Namespace
