Imports Newtonsoft.Json.Converters
Imports Galdetec.Data.Integrations.Accounting.QBD.Sync

' The sync client's contracts with the portal: schedules, check-in, data elements, sync jobs.
Public Class SyncContractTests

    <Fact>
    Public Sub SyncScheduleTravelsWithEnumNames()
        ' The test writes straight into intervalSchedule, syncTimeRange and specificTimes, so a
        ' new SyncSchedule must already hold these objects and the list.
        Dim sched As New SyncSchedule With {.isActive = True, .scheduleName = "Office hours", .scheduleType = syncScheduleType.intervals}
        sched.intervalSchedule.intervalType = syncIntervalType.hours
        sched.intervalSchedule.interval = 2
        sched.syncTimeRange.SyncTimeRangeType = syncValidTimeRangeType.timeRange
        sched.syncTimeRange.startTime = "08:00"
        sched.syncTimeRange.endTime = "17:30"
        sched.specificTimes.Add(New SpecificTimeShedule With {.scheduledTime = "12:00"})

        ' Posted the way the window saves it: a one-element list, indented, with StringEnumConverter.
        Dim json = JsonConvert.SerializeObject(New List(Of SyncSchedule) From {sched}, Formatting.Indented, New StringEnumConverter())
        ' Indented formatting puts a space after each colon, which is why these expected fragments
        ' contain ": ".
        Assert.Contains("""scheduleType"": ""intervals""", json)
        Assert.Contains("""intervalType"": ""hours""", json)
        ' The key keeps its capital S, as the member is named.
        Assert.Contains("""SyncTimeRangeType"": ""timeRange""", json)

        ' The list is read back with the same StringEnumConverter, and index 0 is the single
        ' schedule posted.
        Dim back = JsonConvert.DeserializeObject(Of List(Of SyncSchedule))(json, New StringEnumConverter())(0)
        Assert.Equal("Office hours", back.scheduleName)
        Assert.Equal(syncScheduleType.intervals, back.scheduleType)
        Assert.Equal(syncIntervalType.hours, back.intervalSchedule.intervalType)
        ' interval is a Short, so the expected value is written 2S.
        Assert.Equal(2S, back.intervalSchedule.interval)
        Assert.Equal("08:00", back.syncTimeRange.startTime)
        Assert.Equal("17:30", back.syncTimeRange.endTime)
        ' After this check, a bare new SyncSchedule is serialized with no converter: its
        ' scheduleType must default to specificTimes and still be written as a name.
        Assert.Equal("12:00", back.specificTimes.Single().scheduledTime)

        ' The members' own converters write names without any settings too.
        Assert.Contains("""scheduleType"":""specificTimes""", JsonConvert.SerializeObject(New SyncSchedule()))
    End Sub

    <Fact>
    Public Sub AllDayRangeCoversTheWholeDay()
        Dim range As New SyncTimeRange With {.startTime = "08:00", .endTime = "17:00"}
        ' Switching to allDay overwrites the given 08:00–17:00 with 00:00 and 23:59, the last
        ' minute of the day.
        range.SyncTimeRangeType = syncValidTimeRangeType.allDay
        Assert.Equal("00:00", range.startTime)
        Assert.Equal("23:59", range.endTime)

        ' timeRange keeps the times it is given
        range.startTime = "09:15"
        ' Switching back to timeRange leaves the times as they are, so 09:15 is not reset.
        range.SyncTimeRangeType = syncValidTimeRangeType.timeRange
        Assert.Equal("09:15", range.startTime)

        ' a stored allDay schedule read back without times
        Dim stored = JsonConvert.DeserializeObject(Of SyncTimeRange)("{""SyncTimeRangeType"":""allDay""}")
        ' JSON that carries only allDay and no times still reads back as the full day.
        Assert.Equal("00:00", stored.startTime)
        Assert.Equal("23:59", stored.endTime)
    End Sub

    <Fact>
    Public Sub PortalAnswersReadIntoSyncModels()
        ' The check-in reply mixes flags, counts, a map of sync times by element code and the
        ' current sync job.
        Dim checkIn = JsonConvert.DeserializeObject(Of CheckIn)(
            "{""resultCode"":0,""minSyncVersion"":""2.1.0"",""companyName"":""Acme"",""syncCUS"":true,""cusAddCount"":3," &
            """data_months"":24,""syncTimes"":{""cus"":1700000000}," &
            """currentSyncJob"":{""jobId"":""j1"",""isSingle"":true,""single_element"":""cus"",""cusCount"":12}}")
        Assert.Equal("2.1.0", checkIn.minSyncVersion)
        Assert.Equal("Acme", checkIn.companyName)
        Assert.True(checkIn.syncCUS)
        ' syncINV is absent from the reply, so it keeps the Boolean default of False.
        Assert.False(checkIn.syncINV)
        Assert.Equal(3, checkIn.cusAddCount)
        ' data_months is a Short, so the expected value is written 24S.
        Assert.Equal(24S, checkIn.data_months)
        ' syncTimes is keyed by the element code, here "cus".
        Assert.Equal(1700000000, checkIn.syncTimes("cus"))
        Assert.Equal("j1", checkIn.currentSyncJob.jobId)
        Assert.Equal("cus", checkIn.currentSyncJob.single_element)
        Assert.Equal(12, checkIn.currentSyncJob.cusCount)

        Dim elements = JsonConvert.DeserializeObject(Of List(Of DataElement))(
            "[{""name"":""cus"",""descriptionPlural"":""Customers"",""hasInbound"":true,""isEnabled"":true,""lastSyncTime"":1700000000}," &
            "{""name"":""jrn"",""descriptionPlural"":""Journal Entries"",""isTransaction"":true}]")
        ' ToDictionary throws on a repeated name, so the element list is expected to hold each
        ' name once.
        Dim byName = elements.ToDictionary(Function(e) e.name)
        Assert.Equal("Customers", byName("cus").descriptionPlural)
        Assert.True(byName("cus").hasInbound)
        Assert.True(byName("cus").isEnabled)
        Assert.True(byName("jrn").isTransaction)
        ' isEnabled is missing for "jrn", so it defaults to False while "cus" is explicitly
        ' enabled.
        Assert.False(byName("jrn").isEnabled)
    End Sub

End Class
