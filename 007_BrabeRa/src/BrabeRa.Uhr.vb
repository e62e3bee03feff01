' Clock of the daily restart: ps_Restart reads the hour from here. When the environment variable
' TALNOTIX_MONITOR_STUNDE (0 to 23) is set, its hour replaces the hour of the system clock, so the
' 1 a.m. rule can be run at any time of day.
Partial Class BrabeRa

    Private Shared Function prf_Jetzt() As Date
        Dim stunde As String = Environment.GetEnvironmentVariable("TALNOTIX_MONITOR_STUNDE")
        If String.IsNullOrEmpty(stunde) Then Return Now
        Return Today.AddHours(CInt(stunde)).AddMinutes(Now.Minute)
    End Function

End Class
