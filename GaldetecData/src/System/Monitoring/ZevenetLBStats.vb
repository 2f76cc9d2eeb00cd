' Plain property classes that hold a system statistics payload: a description plus a params object
' grouping host name, a date string, CPU figures, load averages, memory figures and network
' entries. Only Memory computes anything; every other member just stores a value.
Namespace System.Monitoring
    Public Class ZevenetLBStats
        Public Property description As String
        Public Property params As ZevenetParams
    End Class


    Public Class ZevenetParams
        Public Property cpu As cpu
        Public Property [date] As String
        Public Property hostname As String
        Public Property load As load
        Public Property memory As Memory
        ''' <summary>
        ''' Network entries are keyed by string with untyped values, so readers must cast each value
        ''' themselves.
        ''' </summary>
        Public Property network As Dictionary(Of String, Object)
    End Class

    Public Class cpu
        Public Property cores As Integer
        Public Property idle As Decimal
        Public Property iowait As Decimal
        Public Property irq As Decimal
        Public Property nice As Decimal
        Public Property softirq As Decimal
        Public Property sys As Decimal
        Public Property usage As Decimal
        Public Property user As Decimal
    End Class

    Public Class load
        Public Property last_1 As Decimal
        Public Property last_15 As Decimal
        Public Property last_5 As Decimal
    End Class

    Public Class Memory
        Public Property Buffers As Decimal
        Public Property Cached As Decimal
        Public Property MemFree As Decimal
        Public Property MemTotal As Decimal
        Public Property MemUsed As Decimal
        Public ReadOnly Property usage As Decimal
            Get
                ' Computed on every read by assigning to the property name, which sets the
                ' getter's return value. The ratio is rounded to three places before scaling, e.g.
                ' 1000 / 3000 gives 0.333 and then 33.3. If either value is zero or negative the
                ' result is 0, which avoids a division by zero.
                If MemUsed > 0 And MemTotal > 0 Then
                    usage = Math.Round(MemUsed / MemTotal, 3) * 100

                Else
                    usage = 0
                End If
            End Get
        End Property
        Public Property SwapCached As Decimal
        Public Property SwapFree As Decimal
        Public Property SwapTotal As Decimal
        Public Property SwapUsed As Decimal
    End Class
End Namespace
