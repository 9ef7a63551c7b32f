''' <summary>
''' Collects company and administrator details as one step of the setup wizard. On load it fills the
''' country combo with fixed entries and the currency combo from an in-memory table, then applies
''' branding. Next runs check, and only if the five required fields are filled does it hide this
''' form and show frmserver. Cancel hides it and shows frmagreement, and closing the form goes
''' through HandleWizardFormClosing with the cancel handler as its callback.
''' </summary>
Public Class frm_company_configuration
    ''' <summary>
    ''' Builds a three-column table so the combo shows the name and gives the code as its value;
    ''' curr_digit is stored in each row but not bound, so it can only be read from the selected
    ''' row.
    ''' </summary>
    Private Sub Load_currency_master()

        Dim MyDataset As New DataSet
        MyDataset.Tables.Add("curr", "curr")
        MyDataset.Tables("curr").Columns.Add("code", GetType(String))
        MyDataset.Tables("curr").Columns.Add("name", GetType(String))
        MyDataset.Tables("curr").Columns.Add("curr_digit", GetType(Integer))

        MyDataset.Tables(0).Rows.Add(New Object() {"BD", "Bahraini Dinar", 3})
        MyDataset.Tables(0).Rows.Add(New Object() {"AED", "UAE Dirham", 2})
        MyDataset.Tables(0).Rows.Add(New Object() {"KD", "Kuwaiti Dinar", 3})
        MyDataset.Tables(0).Rows.Add(New Object() {"OMR", "Omani Rial", 3})
        MyDataset.Tables(0).Rows.Add(New Object() {"QR", "Qatari Riyal", 2})
        MyDataset.Tables(0).Rows.Add(New Object() {"SR", "Saudi Riyal", 2})
        MyDataset.Tables(0).Rows.Add(New Object() {"US$", "US Dollar", 2})
        MyDataset.Tables(0).Rows.Add(New Object() {"EGY", "Egyptian Pound", 2})

        cmb_currency.DataSource = MyDataset.Tables("curr")
        cmb_currency.DisplayMember = "name"
        cmb_currency.ValueMember = "code"

    End Sub

    Private Sub frm_company_configuration_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Passes Cancel as a callback so that closing the window can follow the same path as
        ' pressing Cancel; the meaning of the False argument is set by HandleWizardFormClosing.
        HandleWizardFormClosing(e, Sub() btn_cancel_Click(sender, EventArgs.Empty), False)
    End Sub

    ''' <summary>
    ''' Tests fields in a fixed order and stops at the first empty one, focusing it. For example,
    ''' with a company name but no currency, only the currency message appears and the later fields
    ''' are not checked. Only exactly empty text fails, so spaces alone pass.
    ''' </summary>
    Private Function check() As Boolean
        If txt_company_name.Text = "" Then
            MsgBox("Please, enter company name")
            txt_company_name.Focus()
            Return False

        ElseIf cmb_currency.Text = "" Then
            MsgBox("Please, select default currency")
            cmb_currency.Focus()
            Return False

        ElseIf txt_user_name.Text = "" Then
            MsgBox("Please, enter admin user name")
            txt_user_name.Focus()
            Return False

        ElseIf txt_id.Text = "" Then
            MsgBox("Please, enter admin user id")
            txt_id.Focus()
            Return False

        ElseIf txt_password.Text = "" Then
            MsgBox("Please, enter admin user password")
            txt_password.Focus()
            Return False

        Else
            Return True
        End If
    End Function

    Private Sub btn_next_Click(sender As Object, e As EventArgs) Handles btn_next.Click
        If check() = True Then
            ' Hiding keeps this form instance and its entered values alive for later steps or a
            ' return visit.
            Me.Hide()
            frmserver.Show()
        End If

    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        frmagreement.Show()
        Me.Hide()
    End Sub

    Private Sub frm_company_configuration_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Leaves Enter and Escape to the focused combo box instead of triggering Next or Cancel.
        If cmb_country.Focused OrElse cmb_currency.Focused Then
            e.Handled = False
            Return
        End If

        Select Case e.KeyCode
            Case Keys.Enter
                btn_next_Click(sender, New EventArgs())

            Case Keys.Escape
                btn_cancel_Click(sender, New EventArgs())
        End Select
    End Sub

    Private Sub frm_company_configuration_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        GroupBox1.Text = "Administrator account"
        GroupBox2.Text = "Company information"
        LoadCountries()
        Load_currency_master()
        SetupWizardBranding.Apply(Me)
    End Sub

    Private Sub LoadCountries()
        cmb_country.Items.Clear()
        ' DisplayMember names the anonymous type's Name property, so each item shows the country
        ' name.
        cmb_country.DisplayMember = "Name"
        cmb_country.ValueMember = "Code"
        cmb_country.Items.AddRange(New Object() {
            New With {.Name = "Bahrain", .Code = "BH"},
            New With {.Name = "Kuwait", .Code = "KW"},
            New With {.Name = "Saudi Arabia", .Code = "SA"},
            New With {.Name = "United Arab Emirates", .Code = "AE"},
            New With {.Name = "Oman", .Code = "OM"},
            New With {.Name = "Qatar", .Code = "QA"},
            New With {.Name = "Egypt", .Code = "EG"},
            New With {.Name = "Sudan", .Code = "SD"},
            New With {.Name = "Iraq", .Code = "IQ"},
            New With {.Name = "Lebanon", .Code = "LB"},
            New With {.Name = "Syria", .Code = "SY"},
            New With {.Name = "Libya", .Code = "LY"}
        })
        ' Defaults to the first entry, which keeps a country selected even though check never
        ' tests it.
        cmb_country.SelectedIndex = 0
    End Sub
End Class
