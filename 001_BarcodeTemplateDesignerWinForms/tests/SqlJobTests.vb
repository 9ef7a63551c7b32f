Imports System.Data.SqlClient
Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Samples
Imports BarcodeTemplate.Core.Serialization
Imports BarcodeTemplate.Data.SqlServer
Imports BarcodeTemplate.Designer.WinForms.Forms
Imports BarcodeTemplate.Designer.WinForms.Services
Imports SolviLorConnections

''' <summary>
''' The SQL jobs and the repositories under them, against the SQL Server stand-in with
''' the designer's tables from the setup wizard's baseline package (003_labels.sql) in a fresh database per test.
''' </summary>
Public Class SqlJobTests
    Implements IClassFixture(Of SqlStandInFixture)

    ''' <summary>
    ''' xUnit shares one fixture across the class but creates a new class instance per test. The
    ''' connection details therefore come from the fixture, while each test gets its own database.
    ''' </summary>
    Private ReadOnly _server As SqlStandInFixture
    ''' <summary>
    ''' Eight hex characters of a new GUID give a database name that is unique to this test
    ''' instance.
    ''' </summary>
    Private ReadOnly _database As String = "Designer" & Guid.NewGuid().ToString("N").Substring(0, 8)

    ''' <summary>
    ''' The constructor creates the database and switches to it, runs the table script, then seeds
    ''' items, all before any test body runs.
    ''' </summary>
    Public Sub New(server As SqlStandInFixture)
        _server = server
        Using connection As New SqlConnection(server.ConnectionString)
            connection.Open()
            Execute(connection, "CREATE DATABASE [" & _database & "]")
            connection.ChangeDatabase(_database)
            ' The script is split on lines that start with GO, because GO separates batches for
            ' SQL tools and is not a statement that SqlCommand can run. Batches that are empty or
            ' only whitespace are skipped.
            For Each batch In File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-tables.sql")).Split({vbLf & "GO"}, StringSplitOptions.RemoveEmptyEntries)
                If batch.Trim() <> "" Then Execute(connection, batch)
            Next
            ' Three items are seeded: two of them contain "Chocolate", but only one is in C01, and
            ' the other is in C02. The search test depends on exactly this split.
            Execute(connection, "INSERT INTO dbo.Items (CompanyCode, ItemCode, Barcode, ProductName, ProductNameAr, Price, Currency, CompanyName, Quantity, Weight, BatchNo, ProDate, ExpDate) VALUES " &
                    "('C01', 'ITM-7', '6291041500213', 'Chocolate Bar 50g', N'لوح شوكولاتة', 0.450, 'BD', 'Bluefield', 2, 0.05, 'B-17', '2026-01-05', '2026-07-05'), " &
                    "('C01', 'ITM-8', '6291041500220', 'Orange Juice 1L', N'عصير برتقال', 0.900, 'BD', 'Bluefield', 1, 1, '', NULL, NULL), " &
                    "('C02', 'ITM-9', '6291041500237', 'Chocolate Cake', N'كعكة', 3.000, 'BD', 'Other', 1, 0, '', NULL, NULL)")
        End Using
    End Sub

    Private Shared Sub Execute(connection As SqlConnection, sql As String)
        Using command As New SqlCommand(sql, connection)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' This points at the per-test database on the shared server.
    ''' </summary>
    Private ReadOnly Property ConnectionString As String
        Get
            Return _server.ConnectionStringFor(_database)
        End Get
    End Property

    ''' <summary>
    ''' Each call builds a fresh repository, so every read after a save goes back to the database
    ''' instead of reusing an earlier object.
    ''' </summary>
    Private Function Repository() As TemplateRepository
        Return New TemplateRepository(New ConnectionFactory(ConnectionString), Nothing)
    End Function

    ''' <summary>
    ''' Saving the same code twice for C01 must update the single row, changing both name and
    ''' printer mode. The loaded template must serialize to the same XML as the one saved, and
    ''' another company must see neither the listing nor the template.
    ''' </summary>
    <Fact>
    Public Sub TemplateSavedThroughTheRepositoryListsAndLoadsBackTheSame()
        Dim template = SampleTemplateFactory.CreateRetail50x30()
        Dim serializer As New XmlTemplateSerializer()
        Repository().Save("C01", template, PrinterMode.Zpl)
        template.TemplateNameEn = "Renamed"
        Repository().Save("C01", template, PrinterMode.Production)

        Dim listed = Repository().List("C01").Single()
        Assert.Equal({"RETAIL_50X30", "Renamed", template.TemplateNameAr, "Production"}, {listed.TemplateCode, listed.TemplateNameEn, listed.TemplateNameAr, listed.PrinterMode.ToString()})
        Assert.Equal(serializer.Serialize(template), serializer.Serialize(Repository().Load("C01", "RETAIL_50X30")))
        Assert.Empty(Repository().List("C02"))
        Assert.Null(Repository().Load("C02", "RETAIL_50X30"))
    End Sub

    ''' <summary>
    ''' A lowercase query must match "Chocolate Bar 50g", so the search ignores case. Every column
    ''' must map through, and CompanyCode is expected to arrive in the Extra bag.
    ''' </summary>
    <Fact>
    Public Sub ItemsAreFoundWithinTheCompanyWithEveryColumn()
        Dim items As New ItemLookupRepository(New ConnectionFactory(ConnectionString))
        Dim chocolate = items.Search("C01", "chocolate").Single()
        Assert.Equal({"6291041500213", "ITM-7", "Chocolate Bar 50g", "لوح شوكولاتة", "BD", "Bluefield", "B-17"}, {chocolate.Barcode, chocolate.ItemCode, chocolate.ProductName, chocolate.ProductNameAr, chocolate.Currency, chocolate.CompanyName, chocolate.BatchNo})
        Assert.Equal({0.45D, 2D, 0.05D}, {chocolate.Price, chocolate.Quantity, chocolate.Weight})
        Assert.Equal({New Date(2026, 1, 5), New Date(2026, 7, 5)}, {chocolate.ProDate.Value, chocolate.ExpDate.Value})
        Assert.Equal("C01", chocolate.Extra("CompanyCode"))
        ' An empty company code is expected to search across companies, which finds the chocolate
        ' items in both C01 and C02.
        Assert.Equal(2, items.Search("", "chocolate").Count)
    End Sub

    ''' <summary>
    ''' The designer is hosted with a connection string and the company code " C01 " with spaces.
    ''' Saving under plain "C01" shows the code is trimmed. An empty template code makes Save ask
    ''' for one through an input box.
    ''' </summary>
    <Fact>
    Public Sub HostedDesignerSavesToSqlAndAsksForAMissingCode()
        Sta(Sub()
                Dim template = SampleTemplateFactory.CreateRetail50x30()
                template.TemplateCode = ""
                Dim d As New FrmTemplateDesigner(ConnectionString, " C01 ", template, PrinterMode.Zpl)
                d.Show()
                Click(d.btnAddLine)
                ' The input answer is queued before Save is clicked, because the prompt opens
                ' modally during that click.
                OnModal(Input("SHELF_1"))
                Click(d.btnSave)
                Assert.Equal("Barcode Template Designer - SHELF_1", d.Text)
                ' The sample's three elements plus the added line give four.
                Assert.Equal(4, Repository().Load("C01", "SHELF_1").Elements.Count)
                Assert.Equal(PrinterMode.Zpl, Repository().List("C01").Single().PrinterMode)
                ' A backup copy is expected under Home/local/BarcodeTemplateSuite/Backups, with a
                ' name built from the save kind and the code.
                Assert.Single(Files("Backups", "saved-sql_SHELF_1_unsaved_*.xml"))
            End Sub)
    End Sub

    ''' <summary>
    ''' A connection string of only whitespace must be rejected in the constructor with an
    ''' ArgumentException.
    ''' </summary>
    <Fact>
    Public Sub HostedStartWithoutConnectionStringIsRefused()
        Sta(Sub()
                Dim ex = Assert.Throws(Of ArgumentException)(Function() New FrmTemplateDesigner(" ", "C01", Nothing, PrinterMode.Thermal))
                Assert.StartsWith("SQL connection string is required.", ex.Message)
            End Sub)
    End Sub

    ''' <summary>
    ''' One EPL template is stored before the designer starts, and the saved settings point the
    ''' designer at this test's database. The first browser visit saves the current template, adding
    ''' a second entry. The second visit opens the stored one.
    ''' </summary>
    <Fact>
    Public Sub TemplateBrowserOpensThePickedTemplateAndSavesTheCurrentOne()
        Repository().Save("C01", New LabelTemplate() With {.TemplateCode = "SHELF", .TemplateNameEn = "Shelf"}, PrinterMode.Epl)
        Sta(Sub()
                DesignerSettings.Save(New DesignerSettings() With {.SqlConnectionString = ConnectionString, .CompanyCode = "C01"})
                Dim d = Designer()
                Click(d.btnAddText)
                OnModal(Dialog(Of FrmTemplateList)(Sub(f)
                                                       Assert.Equal("1 template(s) for company 'C01'.", f._lblStatus.Text)
                                                       f._btnSaveCurrent.PerformClick()
                                                       Assert.Equal(2, f._lstTemplates.Items.Count)
                                                       f._btnClose.PerformClick()
                                                   End Sub))
                Click(d._btnSqlTemplates)
                Assert.Equal("Barcode Template Designer - RETAIL_50X30", d.Text)
                ' The sample's three elements plus the added text element give four.
                Assert.Equal(4, Repository().Load("C01", "RETAIL_50X30").Elements.Count)
                OnModal(Dialog(Of FrmTemplateList)(Sub(f)
                                                       ' Item 1 is expected to be the stored template, as
                                                       ' its EPL mode and the resulting window title show.
                                                       f._lstTemplates.Items(1).Selected = True
                                                       Assert.Equal(PrinterMode.Epl, f._cmbPrinterMode.SelectedItem)
                                                       f._btnOpen.PerformClick()
                                                   End Sub))
                Click(d._btnSqlTemplates)
                Assert.Equal("Barcode Template Designer - SHELF", d.Text)
                ' The stored template was saved with no elements, so the designer must now hold an
                ' empty element list.
                Assert.Empty(Tpl(d).Elements)
            End Sub)
    End Sub

    ''' <summary>
    ''' The password in the connection string is replaced, so the server refuses the login. The
    ''' browser is expected to show the server's message after a "Template list failed: " prefix
    ''' instead of throwing.
    ''' </summary>
    <Fact>
    Public Sub WrongConnectionShowsTheServerError()
        Sta(Sub()
                DesignerSettings.Save(New DesignerSettings() With {.SqlConnectionString = ConnectionString.Replace(SqlStandInFixture.Password, "wrong"), .CompanyCode = "C01"})
                Dim list As New FrmTemplateList(Nothing)
                list.Show()
                ' Pending window messages are pumped before the status label is read.
                Application.DoEvents()
                Assert.StartsWith("Template list failed: Login failed for user 'sa'", list._lblStatus.Text)
            End Sub)
    End Sub

    ''' <summary>
    ''' A saved connection is registered for the test database inside a scope. The template browser
    ''' is then expected to pick it up without any designer settings and report its server and
    ''' database. Item lookup uses the same connection.
    ''' </summary>
    <Fact>
    Public Sub ErpSavedConnectionFillsTheBrowserAndItemLookup()
        Dim builder As New SqlConnectionStringBuilder(ConnectionString)
        Using New SavedConnectionsScope()
            Call New MyRegistryConnection().Add_New_Connection("DesignerTests", builder.DataSource, _database, builder.UserID, builder.Password, "", "", "", True)
            Sta(Sub()
                    Dim list As New FrmTemplateList(Nothing)
                    Assert.Equal("Using SolviLorConnections: " & builder.DataSource & " / " & _database, list._lblStatus.Text)
                    Dim lookup As New FrmItemLookup(SampleTemplateFactory.CreateRetail50x30(), New LabelData() With {.Barcode = "6291041500220"})
                    lookup.Show()
                    ' The search starts from the sample barcode given in LabelData, which matches
                    ' exactly one seeded item. Column 2 of the result list holds the product name.
                    lookup._btnSearch.PerformClick()
                    Assert.Equal("Orange Juice 1L", lookup._lstItems.Items(0).SubItems(2).Text)
                End Sub)
        End Using
    End Sub

    ''' <summary>
    ''' The search box is expected to start with the template's sample barcode. The Arabic query
    ''' must still find the matching item, and a preview image must be rendered for it.
    ''' </summary>
    <Fact>
    Public Sub ItemLookupAppliesThePickedItemAsSampleData()
        Sta(Sub()
                DesignerSettings.Save(New DesignerSettings() With {.SqlConnectionString = ConnectionString, .CompanyCode = "C01"})
                Dim d = Designer()
                OnModal(Dialog(Of FrmItemLookup)(Sub(f)
                                                     Assert.Equal("123456789012", f._txtSearch.Text)
                                                     f._txtSearch.Text = "لوح"
                                                     f._btnSearch.PerformClick()
                                                     Assert.NotNull(f._picPreview.Image)
                                                     f._btnSelect.PerformClick()
                                                 End Sub))
                Click(d._btnItemLookup)
                ' Picking the item fills the sample fields, with the price shown to three
                ' decimals. The batch number reaches the canvas's sample data even though it has
                ' no text box.
                Assert.Equal({"6291041500213", "Chocolate Bar 50g", "0.450", "BD"}, {d._txtSampleBarcode.Text, d._txtSampleProduct.Text, d._txtSamplePrice.Text, d._txtSampleCurrency.Text})
                Assert.Equal("B-17", d._canvas.SampleData.BatchNo)
                ' The title has no "*", so applying sample data must not mark the template as
                ' modified.
                Assert.DoesNotContain("*", d.Text)
            End Sub)
    End Sub
End Class
