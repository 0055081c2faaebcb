''' <summary>
''' 013 belnetor.MDE.Wawi.Preise: price lookups through a signed-in company of the host, whose price
''' table lives in the SQL Server stand-in.
''' </summary>
<Collection("SQL Server stand-in")>
Public Class PreiseTests

    Private ReadOnly _database As String

    Public Sub New(fixture As SqlServerFixture)
        ' Company 88 has two sales (VK) rows for the same article, a general one with Konto NULL
        ' on list 1 and one for D100000 on list 2, plus a purchase (EK) row; the only row for
        ' company 89 is in CHF, so the company signed in decides which rows count.
        _database = fixture.CreateDatabase(
            "INSERT INTO HostPreise (Mandant, Bereich, Artikelnummer, AuspraegungID, Konto, Preisliste, Einzelpreis, Rabattsatz, Waehrung, Rabattfaehig, Nachkommastellen, Preiseinheit) VALUES (88, 'VK', '00100041', 0, NULL, 1, 12.50, 5, 'EUR', -1, 2, 1)",
            "INSERT INTO HostPreise (Mandant, Bereich, Artikelnummer, AuspraegungID, Konto, Preisliste, Einzelpreis, Rabattsatz, Waehrung, Rabattfaehig, Nachkommastellen, Preiseinheit) VALUES (88, 'VK', '00100041', 0, 'D100000', 2, 11.00, 7.5, 'EUR', 0, 2, 1)",
            "INSERT INTO HostPreise (Mandant, Bereich, Artikelnummer, AuspraegungID, Konto, Preisliste, Einzelpreis, Rabattsatz, Waehrung, Rabattfaehig, Nachkommastellen, Preiseinheit) VALUES (88, 'EK', '00100041', 0, NULL, 0, 8.00, 3, 'EUR', -1, 2, 10)",
            "INSERT INTO HostPreise (Mandant, Bereich, Artikelnummer, AuspraegungID, Konto, Preisliste, Einzelpreis, Rabattsatz, Waehrung, Rabattfaehig, Nachkommastellen, Preiseinheit) VALUES (89, 'VK', '00100041', 0, NULL, 3, 20.00, 0, 'CHF', -1, 2, 1)")
    End Sub

    <Fact>
    Public Sub SalesPriceAndDiscountOfACustomerWithItsOwnPrice()
        Dim preise As New belnetor.MDE.Wawi.Preise()
        ' Signs in to company 88 of the new database; every lookup on this object reads that
        ' company's rows.
        preise.InitMandant(88, _database, "Sage", "")
        Dim price As Decimal, handle As Integer, currency As String = "", discountable As Boolean = True, decimals As Short
        ' price, handle, currency, discountable and decimals are filled by the call; discountable
        ' starts True so the later False shows it came from Rabattfaehig 0 of the customer row.
        preise.GetVKEinzelpreis("00100041", 0, "D100000", DateTime.Now, 1, price, handle, currency, False, discountable, decimals)
        Dim discount As Decimal, discountHandle As Integer, external As Boolean
        preise.GetVKRabattsatz("00100041", 0, "D100000", DateTime.Now, 1, discount, discountHandle, external)

        ' The customer's own row wins over the general one: 11.00 and 7.5 from list 2 rather than
        ' 12.50 and 5 from list 1.
        Assert.Equal({11D, 7.5D}, {price, discount})
        ' The handle returned equals the Preisliste of the chosen row, 2.
        Assert.Equal(2, handle)
        Assert.False(discountable)

        ' A customer without an own row gets the price for all customers.
        preise.GetVKEinzelpreis("00100041", 0, "D200000", DateTime.Now, 1, price, handle, currency, False, discountable, decimals)
        Assert.Equal(12.5D, price)
    End Sub

    <Fact>
    Public Sub PurchasePriceWithDiscountAndPriceUnit()
        Dim preise As New belnetor.MDE.Wawi.Preise()
        preise.InitMandant(88, _database, "Sage", "")
        Dim price, discount As Decimal, unit As Integer
        ' The single EK row gives price 8, discount 3 and Preiseinheit 10; K70000 has no row of
        ' its own.
        preise.GetEKEinzelpreis("00100041", 0, "K70000", 1, price, discount, unit)
        Assert.Equal({8D, 3D}, {price, discount})
        Assert.Equal(10, unit)
    End Sub

    <Fact>
    Public Sub AnotherCompanySignsInAgain()
        Dim preise As New belnetor.MDE.Wawi.Preise()
        preise.InitMandant(88, _database, "Sage", "")
        ' Signing in a second time on the same object must switch companies: after 89 the lookup
        ' for D100000 finds only 89's CHF row at 20.00, not 88's own row for that customer.
        preise.InitMandant(89, _database, "Sage", "")
        Dim price As Decimal, handle As Integer, currency As String = "", discountable As Boolean, decimals As Short
        preise.GetVKEinzelpreis("00100041", 0, "D100000", DateTime.Now, 1, price, handle, currency, False, discountable, decimals)
        Assert.Equal(20D, price)
        Assert.Equal("CHF", currency)
    End Sub

End Class
