Imports Galdetec.Data
Imports Galdetec.Data.App.Accounts.Automation
Imports Galdetec.Data.System.Monitoring
Imports AutomationCustomer = Galdetec.Data.Customers.Automation.Customer

' The rules the library's classes compute.
Public Class RuleTests

    ''' <summary>
    ''' fullName joins the present name parts with single spaces, and leaves out a Nothing middle
    ''' name without a double space.
    ''' </summary>
    <Fact>
    Public Sub FullNamesJoinTheNameParts()
        Dim person As New Contact With {.firstName = "Ann", .middleName = "B", .lastName = "Lee"}
        Assert.Equal("Ann B Lee", person.fullName)
        person.middleName = Nothing
        Assert.Equal("Ann Lee", person.fullName)

        ' The automation customer gives a middle initial its period, once.
        Dim cust As New AutomationCustomer With {.firstName = "Ann", .middleName = "B", .lastName = "Cole"}
        ' The automation customer adds a period after the middle name.
        Assert.Equal("Ann B. Cole", cust.FullName)
        cust.middleName = "B."
        ' A middle name that already ends in a period gets no second one.
        Assert.Equal("Ann B. Cole", cust.FullName)
        cust.middleName = ""
        ' An empty middle name is skipped entirely, giving "Ann Cole" with one space.
        Assert.Equal("Ann Cole", cust.FullName)
    End Sub

    <Fact>
    Public Sub QueueLatencyPastItsLimit()
        ' queueLatency is the given time minus queueTime: 1090 - 1000 = 90.
        Dim task As New AutomationTask With {.queueTime = 1000, .maxLatenySeconds = 60}
        Assert.Equal(90, task.queueLatency(1090))
        ' A latency of 90 is past the 60 second limit.
        Assert.True(task.maxQueueLatencyExceeded(1090))
        ' At 1060 the latency is exactly 60, which does not count as exceeded, so only a latency
        ' above the limit trips it.
        Assert.False(task.maxQueueLatencyExceeded(1060))
    End Sub

    <Fact>
    Public Sub LatencyLimitOfZeroOrLessIsOff()
        ' A limit of 0 turns the check off, even at a latency of 99000.
        Dim task As New AutomationTask With {.queueTime = 1000, .maxLatenySeconds = 0}
        Assert.False(task.maxQueueLatencyExceeded(100000))
        task.maxLatenySeconds = -1
        Assert.False(task.maxQueueLatencyExceeded(100000))
    End Sub

    <Fact>
    Public Sub LoadBalancerMemoryUsageIsAPercentage()
        ' The memory figures sit under params.memory in the load balancer's stats reply.
        Dim stats = JsonConvert.DeserializeObject(Of ZevenetLBStats)(
            "{""description"":""System stats"",""params"":{""hostname"":""lb1"",""memory"":{""MemTotal"":8000,""MemUsed"":3000}}}")
        ' usage = MemUsed / MemTotal * 100: 3000 / 8000 = 0.375, giving 37.5.
        Assert.Equal(37.5D, stats.params.memory.usage)

        Dim memory As New Memory With {.MemTotal = 3, .MemUsed = 1}
        ' 1 / 3 gives 33.333…, which comes back rounded to one decimal as 33.3.
        Assert.Equal(33.3D, memory.usage)
        memory.MemTotal = 0
        ' A MemTotal of zero yields 0 rather than a division error.
        Assert.Equal(0D, memory.usage)
    End Sub

End Class
