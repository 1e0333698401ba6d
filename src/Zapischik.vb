''' <summary>
''' Writes first-run values to HKEY_LOCAL_MACHINE that Prover later reads. VvodParol stores a
''' registration string once two supplied strings match. iDateInserter records the install date and
''' a check number derived from it. Each write happens only when the value is absent, so existing
''' entries are not overwritten, and Insert_iDate must run before Prover can report a running trial.
''' </summary>
Public Class Zapischik
    Public Class VvodParol
        Private iPass As String
        Private iPassKeyPath As String
        Private iPassKeyName As String
        Private iParol As String
        Private iSubmParol As String
        

        Public Sub New(ByVal diPass As String, ByVal diPassKeyPath As String, ByVal diPassKeyName As String, ByVal diParol As String, ByVal diSubmParol As String)
            MyBase.New()
            iPass = diPass
            iPassKeyPath = diPassKeyPath
            iPassKeyName = diPassKeyName
            iParol = diParol
            iSubmParol = diSubmParol
        End Sub
        Public ReadOnly Property AcceptPass() As Boolean
            Get
                If iParol = iSubmParol Then
                    Try
                        Dim S As String = QueryValue(HKEY_LOCAL_MACHINE, iPassKeyPath, iPassKeyName)
                        ' QueryValue yields Nothing when the value is missing, because its type
                        ' then matches neither REG_SZ nor REG_DWORD; an existing empty string is
                        ' left as it is.
                        If IsNothing(S) = True Then
                            CreateNewKey(HKEY_LOCAL_MACHINE, iPassKeyPath)
                            SetKeyValue(HKEY_LOCAL_MACHINE, iPassKeyPath, iPassKeyName, iPass, REG_SZ)
                        End If
                    Catch ex As Exception

                    End Try
                    ' Registry exceptions are swallowed, so a match returns True even if nothing
                    ' was written.
                    Return True

                Else
                    ' 0 converts to False.
                    Return 0
                End If
            End Get
        End Property
    End Class
    Public Class iDateInserter
        Private Trial As Integer
        Private iDte As Date

        Private iStrah As Integer
        Private iDateKeyPath As String
        Private iDateKeyName As String
        Private iStrahKeyPath As String
        Private iStrahKeyName As String

        Public Sub New(ByVal diDateKeyPath As String, ByVal diDateKeyName As String, ByVal diDte As Date, ByVal diStrahKeyPath As String, ByVal diStrahKeyName As String, ByVal dTrial As Integer)
            MyBase.New()
            iDateKeyPath = diDateKeyPath
            iDateKeyName = diDateKeyName
            iDte = diDte
            iStrahKeyPath = diStrahKeyPath
            iStrahKeyName = diStrahKeyName
            ' Assigning the Double to an Integer rounds the same way as Math.Round in Prover, so
            ' both sides get the same number from the same day, month and year.
            iStrah = iDte.Day * 111119 / ((iDte.Month + 11) * 93) * 891 / 11 + iDte.Year * iDte.Year
            Trial = dTrial
        End Sub
        Public Function Insert_iDate()

            'Check if the Date is already in the register. If not, insert it.
            Try
                Dim S As String = QueryValue(HKEY_LOCAL_MACHINE, iDateKeyPath, iDateKeyName)


                If IsNothing(S) = True Then
                    CreateNewKey(HKEY_LOCAL_MACHINE, iDateKeyPath)
                    ' MM/dd/yy is the form Prover parses with its en-US format.
                    SetKeyValue(HKEY_LOCAL_MACHINE, iDateKeyPath, iDateKeyName, Format(iDte, "MM/dd/yy"), REG_SZ)


                    ' Shown only on first run, when no date was stored yet.
                    MessageBox.Show("This is a shareware program with a trial period of " & Trial & " days.", "Trial version", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                    

                End If
            Catch
            End Try
            'enter strah key value
            Try
                ' A separate Try block, so a failure while storing the date still lets the check
                ' number be written.
                Dim S As String = QueryValue(HKEY_LOCAL_MACHINE, iStrahKeyPath, iStrahKeyName)


                If IsNothing(S) = True Then
                    CreateNewKey(HKEY_LOCAL_MACHINE, iStrahKeyPath)
                    ' The number is stored as text, and Prover converts it back to Integer before
                    ' comparing.
                    SetKeyValue(HKEY_LOCAL_MACHINE, iStrahKeyPath, iStrahKeyName, iStrah, REG_SZ)


                End If
            Catch
            End Try
        End Function

    End Class
End Class
