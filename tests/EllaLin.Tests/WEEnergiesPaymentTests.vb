Imports System.IO

Public Class WEEnergiesPaymentTests

    <Fact>
    Public Sub PaymentMakesOneVendorCheckForTheSelectedAccountsAndEmailsTheSummary()
        Dim csv = WEEnergiesCompareTests.Csv("Property,Unit,Premise ID,Account Number,Balance,Bill Due Date,Rate",
                                             "MAPLE,101,4400101,WE-1001,120.50,12/20/2026,R1", "MAPLE,102,4400102,WE-1002,0.00,12/20/2026,R1",
                                             "OAK,A2,4400202,WE-2002,79.50,12/22/2026,R1", "MAPLE,WEAccount#9001,5500100,WE-9001,30.00,12/22/2026,G1",
                                             "PINE,2,4400302,WE-3002,-12.40,12/22/2026,R1")
        Using rm As New StandIn
            Dim main = rm.LogIn()
            Dim form = StandIn.OpenTool(Of EllaLin.CYNORIAEnergiesPayment)(main, main.TsbWEEnergiesPayment)
            form.TxPaymentLookbackDays.Text = "30"
            Assert.Equal(3, New EllaLin.UIHelper().PopulateBanksDropDown(New ComboBox, False))
            Assert.DoesNotContain("Old Roofing Co", form.cboVendor.Items.Cast(Of DataRowView).Select(Function(v) CStr(v("VendorName"))))
            form.cboVendor.SelectedValue = 1
            Using New Dialogs(WEEnergiesCompareTests.PickFile(csv))
                form.CbSelectImportFile.PerformClick()
            End Using
            form.CboWEEnergiesColumnProperty.Text = "Property"
            form.CboWEEnergiesColumnUnit.Text = "Unit"
            form.CboWEEnergiesColumnPremiseID.Text = "Premise ID"
            form.CboWEEnergiesColumnAccountNumber.Text = "Account Number"
            form.CboWEEnergiesColumnBalance.Text = "Balance"
            form.CboWEEnergiesColumnBillDueDate.Text = "Bill Due Date"
            form.CboExpenseAccount.SelectedValue = 61
            form.CboBankAccount.SelectedValue = 1
            form.TxToEmail.Text = "ap@caldezoproperties.example"
            form.TxCCEmail.Text = "owner@caldezoproperties.example"
            form.ChkOnlyShowAccountsWithBalance.Checked = True
            form.ChkHideAllOtherColumns.Checked = True
            form.ChkHideAllOtherColumns.Checked = False
            form.ChkHideAllOtherColumns.Checked = True
            Assert.Single(form.DgvWEEnergiesData.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Name = "Paid"))
            Assert.Equal("WE-1001 WE-2002 WE-9001", String.Join(" ", form.DgvWEEnergiesData.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("Account Number").Value)))
            Assert.Equal("Property,Unit,Premise ID,Account Number,Paid,Balance,Bill Due Date", String.Join(",",
                form.DgvWEEnergiesData.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).Select(Function(c) c.Name)))

            form.DgvWEEnergiesData.SelectAll()
            Using answered As New Dialogs(Dialogs.Yes)
                form.CbCheck.PerformClick()
                Assert.Contains("Check created for a total of $230.00.", answered.Text)
            End Using
            Dim check = rm.Rows("Checks").Last()
            Assert.Equal("1 Vendor 1 ACH 230.00", $"{check("AccountID")} {check("AccountType")} {check("BankID")} {check("Reference")} {check("Amount")}")
            Assert.Equal("1/1 120.50 61; 2/6 79.50 61; 1/-1 30.00 61", String.Join("; ", rm.Rows("CheckDetails").Where(Function(d) CInt(d("CheckID")) = CInt(check("ID"))).
                OrderByDescending(Function(d) CDec(d("Amount"))).Select(Function(d) $"{d("PropertyID")}/{d("UnitID")} {d("Amount")} {d("GLAccountID")}")))
            Dim email = File.ReadAllText(Directory.GetFiles(rm.Outbox).Single())
            Assert.Contains("""CC"": ""owner@caldezoproperties.example""", email)
            Assert.Contains("<td>WE-9001</td>\n                    <td>5500100</td>\n                    <td>MAPLE</td>\n                    <td></td>", email)

            ' The next file is loaded while the property-level line just paid is within the look-back.
            Using New Dialogs(WEEnergiesCompareTests.PickFile(csv))
                form.CbSelectImportFile.PerformClick()
            End Using
            Assert.Equal(5, form.DgvWEEnergiesData.Rows.Count)
            File.Delete(csv)

            ' A file with no positive balance leaves the filtered grid empty.
            csv = WEEnergiesCompareTests.Csv("Property,Unit,Premise ID,Account Number,Balance,Bill Due Date,Rate", "PINE,2,4400302,WE-3002,-12.40,12/22/2026,R1")
            Using New Dialogs(WEEnergiesCompareTests.PickFile(csv))
                form.CbSelectImportFile.PerformClick()
            End Using
            form.CboWEEnergiesColumnBalance.Text = "Balance"
            form.ChkOnlyShowAccountsWithBalance.Checked = False
            form.ChkOnlyShowAccountsWithBalance.Checked = True
            Assert.Equal(0, form.DgvWEEnergiesData.Rows.Count)
            File.Delete(csv)
        End Using
    End Sub

    <Fact>
    Public Sub ANonNumericLookbackShowsTheCodesMessageAndLoadsNoFile()
        Using rm As New StandIn
            Dim main = rm.LogIn()
            Dim form = StandIn.OpenTool(Of EllaLin.CYNORIAEnergiesPayment)(main, main.TsbWEEnergiesPayment)
            form.TxPaymentLookbackDays.Text = "thirty"
            Using answered As New Dialogs
                form.CbSelectImportFile.PerformClick()
                Assert.Equal("WE Energies Payment: The Payment Lookback Days value must be numeric.", answered.Text)
            End Using
            Assert.Equal("", form.TxImportFile.Text)
        End Using
    End Sub
End Class
