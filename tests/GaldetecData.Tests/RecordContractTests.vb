Imports Galdetec.Data
Imports Galdetec.Data.App
Imports Galdetec.Data.Integrations.Accounting.QBD.Sync
Imports Galdetec.Data.Integrations.Accounting.QBO.Transactions
Imports Galdetec.Data.Integrations.Accounting.QBO.WebHooks
Imports Galdetec.Data.Integrations.Payments.QBPayments.ACH
Imports Galdetec.Data.Payments
Imports QBD = Galdetec.Data.Integrations.Accounting.QBD

' The records the clients read and write as JSON.
Public Class RecordContractTests

    ''' <summary>
    ''' The customer array mixes key casings ("Id" beside "customerName") and nests a billing
    ''' address object and a shipping address list, and every one of these must land on its
    ''' property.
    ''' </summary>
    <Fact>
    Public Sub QuickBooksRecordsReadWithTheirAddresses()
        ' The portal's inbound customers, read as the customer sync reads them.
        Dim customers = JsonConvert.DeserializeObject(Of IEnumerable(Of QBD.Customer))(
            "[{""Id"":""80000001-1"",""customerName"":""Acme"",""firstName"":""Ann"",""editSequence"":""17"",""added"":true," &
            """billingAddress"":{""address1"":""1 Main St"",""city"":""Austin"",""postalCode"":""78701""}," &
            """shippingAddresses"":[{""city"":""Dallas"",""isPrimary"":true}]}]")
        ' Single throws unless the array read back as exactly one customer, so a payload that
        ' splits or drops the record fails here rather than at a later assert.
        Dim c = customers.Single()
        Assert.Equal("80000001-1", c.Id)
        Assert.Equal("Ann", c.firstName)
        Assert.Equal("17", c.editSequence)
        Assert.True(c.added)
        Assert.Equal("Austin", c.billingAddress.city)
        ' The singular ShippingAddress is a different member from the shippingAddresses list:
        ' although the list holds a primary Dallas address, the test requires the singular one's
        ' city to stay Nothing after the read.
        Assert.Null(c.ShippingAddress.city)
        Assert.True(c.shippingAddresses.Single().isPrimary)

        Dim vendor = JsonConvert.DeserializeObject(Of IEnumerable(Of QBD.Vendor))(
            "[{""id"":""V1"",""vendorName"":""Paper Co"",""changed"":true,""vendorAddress"":{""city"":""Reno"",""state"":""NV""}}]").Single()
        Assert.Equal("Paper Co", vendor.vendorName)
        Assert.Equal("NV", vendor.vendorAddress.state)
        ' The vendor JSON has no shippingAddress key, yet the test requires that member to be
        ' non-null, so a vendor read from the portal always carries a shipping address object.
        Assert.NotNull(vendor.shippingAddress)

        ' The feedback posted back after QuickBooks took the records.
        Dim feedback As New List(Of UpdateItem) From {New UpdateItem With {.id = "80000001-1", .tempID = "t9", .updateType = "add", .editSequence = "18"}}
        ' An exact string compare pins key order and casing, including tempID's capital ID;
        ' reordering, renaming or adding an UpdateItem member breaks this contract with the
        ' portal.
        Assert.Equal("[{""id"":""80000001-1"",""tempID"":""t9"",""updateType"":""add"",""editSequence"":""18""}]", JsonConvert.SerializeObject(feedback))

        ' The portal sends errors as an empty string on success, and the read must accept it.
        Dim result = JsonConvert.DeserializeObject(Of PostResult)("{""success"":true,""errors"":"""",""httpStatusResult"":""OK""}")
        Assert.True(result.success)
        Assert.Equal("OK", result.httpStatusResult)
    End Sub

    <Fact>
    Public Sub TypeEnumsAreWrittenByName()
        Dim method As New CustomerPaymentMethod With {
            .payTypeId = GALDETECPaymentType.QBPACH,
            .gatewayType = GALDETECPaymentGatewayType.ach,
            .creditCard = New CreditCard With {.cardType = GALDETECCardType.visa}}
        ' Only payTypeId leaves as a number: QBPACH has to serialize as 12, so renumbering that
        ' enum changes what the portal stores.
        Dim json = JsonConvert.SerializeObject(method)
        ' payTypeId is the database id, the others are names
        Assert.Contains("""payTypeId"":12", json)
        Assert.Contains("""gatewayType"":""ach""", json)
        Assert.Contains("""cardType"":""visa""", json)
        ' Reading the JSON back turns the name "visa" into the enum again, so the card type
        ' survives a round trip.
        Assert.Equal(GALDETECCardType.visa, JsonConvert.DeserializeObject(Of CustomerPaymentMethod)(json).creditCard.cardType)

        ' The enum value serialized on its own still comes out as a quoted name, so the name
        ' conversion holds for AddressType itself and not only where a member declares it.
        Assert.Equal("""Shipping""", JsonConvert.SerializeObject(AddressType.Shipping))
        ' The PhoneNumber constructor takes the number and then its type, and the type is written
        ' under the key Phone_number_type as its name.
        Assert.Contains("""Phone_number_type"":""mobile""", JsonConvert.SerializeObject(New PhoneNumber("555-0100", PhoneNumber.ENnumberType.mobile)))
    End Sub

    <Fact>
    Public Sub WebhookPayloadUsesItsOwnKeyNames()
        Dim payload = "{""eventNotifications"":[{""realmId"":""4620816365"",""dataChangeEvent"":{""entities"":[" &
            "{""name"":""Invoice"",""id"":""42"",""operation"":""Update"",""lastUpdated"":""2024-01-02T03:04:05.000Z""}]}}]}"
        ' WebhooksData is nested in WebhooksNotification and takes the whole notification body.
        Dim data = JsonConvert.DeserializeObject(Of WebhooksNotification.WebhooksData)(payload)
        Dim ev = data.EventNotifications.Single()
        Assert.Equal("4620816365", ev.RealmId)
        ' The JSON key dataChangeEvent lands on the DataEvents property, so the mapping is by
        ' declared JSON name, not by property name.
        Dim entity = ev.DataEvents.Entities.Single()
        Assert.Equal("Invoice", entity.Name)
        Assert.Equal("42", entity.Id)
        Assert.Equal("Update", entity.Operation)
        ' LastUpdated must come back as the exact sent text, with milliseconds and the Z, not
        ' reformatted as a date.
        Assert.Equal("2024-01-02T03:04:05.000Z", entity.LastUpdated)

        ' Writing uses the JSON key names again, so the payload round-trips in the webhook's own
        ' shape.
        Assert.Contains("""dataChangeEvent"":{""entities"":[", JsonConvert.SerializeObject(data))
    End Sub

    <Fact>
    Public Sub ShortDatesAreYearMonthDay()
        ' transDate carries 14:30 on purpose, to show that the time part is dropped on write.
        Dim t As New Transaction With {.transId = "7", .transDate = New Date(2024, 3, 5, 14, 30, 0), .dueDate = New Date(2024, 4, 4)}
        Dim json = JsonConvert.SerializeObject(t)
        Assert.Contains("""transDate"":""2024-03-05""", json)
        Assert.Contains("""dueDate"":""2024-04-04""", json)

        ' Reading "2024-03-05" gives midnight of that day, so the 14:30 from before the round trip
        ' is gone.
        Dim back = JsonConvert.DeserializeObject(Of Transaction)(json)
        Assert.Equal(New Date(2024, 3, 5), back.transDate)
        Assert.Equal(New Date(2024, 4, 4), back.dueDate)
    End Sub

    <Fact>
    Public Sub ShortDateRejectsOtherText()
        ' Assert.Throws matches the exact exception type, so month/day/year text must surface as
        ' FormatException and a JSON null as ArgumentNullException, not as a JSON error type.
        Assert.Throws(Of FormatException)(Function() JsonConvert.DeserializeObject(Of Transaction)("{""transDate"":""03/05/2024""}"))
        Assert.Throws(Of ArgumentNullException)(Function() JsonConvert.DeserializeObject(Of Transaction)("{""transDate"":null}"))
    End Sub

    <Fact>
    Public Sub BankAccountDefaultIsBooleanText()
        ' The text "1" is taken as true and stored as the string "True".
        Dim add = JsonConvert.DeserializeObject(Of BankAccountAdd)("{""name"":""Operating"",""default"":""1""}")
        Assert.Equal("True", add.default)
        ' The value is written as the string "True", not as a JSON boolean.
        Assert.Contains("""default"":""True""", JsonConvert.SerializeObject(add))

        ' Assigning lower-case "false" normalizes it to "False".
        add.default = "false"
        Assert.Equal("False", add.default)
        ' Text that is not a boolean is rejected by the setter with InvalidCastException, so the
        ' member never holds anything but "True" or "False".
        Assert.Throws(Of InvalidCastException)(Sub() add.default = "maybe")
    End Sub

End Class
