Imports Galdetec.Data
Imports Galdetec.Data.Integrations.Accounting.QBD
Imports Galdetec.Data.Integrations.Accounting.QBD.Sync

' Builds a sync schedule and a QuickBooks customer with the library's classes,
' writes each as JSON, reads the JSON back and prints both.
Module Program

    ''' <summary>
    ''' Each object is printed twice, first as indented JSON and then from the copy read back, so
    ''' any field lost in the round trip shows up as a difference between the two prints.
    ''' </summary>
    Sub Main()
        Dim schedule As New SyncSchedule With {.isActive = True, .scheduleName = "Every 30 minutes, all day", .scheduleType = syncScheduleType.intervals}
        ' intervalSchedule, syncTimeRange, billingAddress and contacts are written to here without
        ' being assigned first, so these lines rely on the classes creating those members when the
        ' object is constructed.
        schedule.intervalSchedule.intervalType = syncIntervalType.minutes
        schedule.intervalSchedule.interval = 30
        schedule.syncTimeRange.SyncTimeRangeType = syncValidTimeRangeType.allDay

        Dim customer As New Customer With {.Id = "80000001-1", .customerName = "Acme Supply", .firstName = "Ann", .lastName = "Lee", .editSequence = "17"}
        customer.billingAddress.address1 = "1 Main St"
        customer.billingAddress.city = "Austin"
        customer.billingAddress.state = "TX"
        customer.billingAddress.postalCode = "78701"
        customer.contacts.Add(New Contact With {.firstName = "Ann", .middleName = "B", .lastName = "Lee", .isPrimary = True})

        Dim scheduleJson = JsonConvert.SerializeObject(schedule, Formatting.Indented)
        Console.WriteLine("SyncSchedule JSON:")
        Console.WriteLine(scheduleJson)
        Dim scheduleBack = JsonConvert.DeserializeObject(Of SyncSchedule)(scheduleJson)
        ' startTime and endTime were never set above, so the last two placeholders show whatever
        ' defaults the JSON carried for them.
        Console.WriteLine("Read back: {0}, {1} every {2} {3}, {4} {5}-{6}", scheduleBack.scheduleName, scheduleBack.scheduleType,
                          scheduleBack.intervalSchedule.interval, scheduleBack.intervalSchedule.intervalType,
                          scheduleBack.syncTimeRange.SyncTimeRangeType, scheduleBack.syncTimeRange.startTime, scheduleBack.syncTimeRange.endTime)
        Console.WriteLine()

        ' Unset text fields are left out to keep the print short.
        Dim customerJson = JsonConvert.SerializeObject(customer, Formatting.Indented, New JsonSerializerSettings With {.NullValueHandling = NullValueHandling.Ignore})
        Console.WriteLine("Customer JSON:")
        Console.WriteLine(customerJson)
        ' Fields left out of the JSON because they were null stay at whatever the Customer
        ' constructor gives them.
        Dim customerBack = JsonConvert.DeserializeObject(Of Customer)(customerJson)
        ' contacts(0) needs at least one contact in the read-back list; the one added above
        ' supplies it, and an empty list would throw ArgumentOutOfRangeException here.
        Console.WriteLine("Read back: {0} ({1}), contact {2}, billing {3}, {4} {5} {6}", customerBack.customerName, customerBack.Id,
                          customerBack.contacts(0).fullName, customerBack.billingAddress.address1, customerBack.billingAddress.city,
                          customerBack.billingAddress.state, customerBack.billingAddress.postalCode)
    End Sub

End Module
