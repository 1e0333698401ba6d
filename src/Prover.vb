''' <summary>
''' Works out the license state from HKEY_LOCAL_MACHINE values each time TsiCupleno is read. It
''' returns 1 when the registration value is non-empty. It returns 2 while the trial is running and
''' the stored check number matches the one derived from the install date, and 3 otherwise. The
''' constructor only stores key paths and the trial length, so the install date and check number
''' must already be written before 2 can be returned.
''' </summary>
Public Class Prover
    Public iDte As Date
    Public CuplStr As String
    Private TrialPeriod As Integer
    Private RegisteredKeyName As String
    Private RegisteredKeyPath As String
    Private iDateKeyPath As String
    Private iDateKeyName As String
    Private iStrah As Integer
    Private iStrahKeyPath As String
    Private iStrahKeyName As String
    ''' <summary>
    ''' The en-US format makes the install date, stored as MM/dd/yy, parse month-first whatever the
    ''' device culture is.
    ''' </summary>
    Private myDTFI As  _
    System.Globalization.DateTimeFormatInfo = _
    New System.Globalization.CultureInfo("en-US", False). _
 DateTimeFormat
    Private Value As Integer
    Public Sub New(ByVal dRegisteredKeyPath As String, ByVal dRegisteredKeyName As String, ByVal diDateKeyPath As String, ByVal diDateKeyName As String, ByVal dTrialPeriod As Integer, ByVal diStrahKeyPath As String, ByVal diStrahKeyName As String)

        me.RegisteredKeyPath = dRegisteredKeyPath
        me.RegisteredKeyName = dRegisteredKeyName
        me.iDateKeyPath = diDateKeyPath
        me.iDateKeyName = diDateKeyName
        me.TrialPeriod = dTrialPeriod
        me.iStrahKeyPath = diStrahKeyPath
        me.iStrahKeyName = diStrahKeyName
    End Sub
    Public ReadOnly Property TsiCupleno() As Integer
        Get
            'Checks if an InfoString which was put in by me is
            'present in reistration storage. If so then check if it is
            'changed.


            Try
                ' A missing or empty registration value, or a read error, moves on to the trial
                ' check.
                CuplStr = RegistryModule.QueryValue(HKEY_LOCAL_MACHINE, RegisteredKeyPath, RegisteredKeyName)
                If CuplStr <> "" Then
                    Value = 1
                Else
                    Value = 2
                End If
            Catch e As Exception
                Value = 2

            End Try

            If Value = 1 Then


                Return 1
            End If
            'No InfoString which should have been in storage is not there,
            'or it is changed. Start checking if trial period is expired.
            Try
                iDte = Convert.ToDateTime(RegistryModule.QueryValue(HKEY_LOCAL_MACHINE, iDateKeyPath, iDateKeyName), myDTFI)
                ' With TrialPeriod 30, install day plus 29 is the last valid day: the thirtieth
                ' day still passes and the next day returns 3.
                If (iDte.AddDays(TrialPeriod - 1) < Today) Then

                    Return 3
                Else

                    Try
                        iStrah = QueryValue(HKEY_LOCAL_MACHINE, iStrahKeyPath, iStrahKeyName)


                        ' This is the same formula iDateInserter stores, so changing the stored
                        ' date or the stored number alone makes them disagree.
                        If iStrah = Math.Round(iDte.Day * 111119 / ((iDte.Month + 11) * 93) * 891 / 11 + iDte.Year * iDte.Year) Then

                            'Trial period sitll valid
                            Return 2
                        Else
                            Return 3
                        End If

                    Catch e As Exception


                        Value = 2

                    End Try

                End If
            Catch e As Exception

                ' A missing or unparseable install date is treated as expired.
                Return 3
            End Try
        End Get
    End Property
End Class
