' Supplies dashboard counters. Each shared function opens its own connection, counts every row of
' one table (students, results or transcripts) with COUNT(*), and returns the count as an Integer.
Imports System
Imports MySql.Data.MySqlClient

Public Class DashboardDAL

    ' ========================
    ' TOTAL STUDENTS
    ' ========================
    Public Shared Function GetTotalStudents() As Integer

        Dim count As Integer = 0

        Using con As MySqlConnection = DatabaseHelper.GetConnection()

            Dim cmd As New MySqlCommand(
            "SELECT COUNT(*) FROM students",
            con)

            ' MySQL returns COUNT(*) as a 64-bit value; Convert.ToInt32 narrows it and would throw
            ' OverflowException above Int32.MaxValue rows.
            count = Convert.ToInt32(cmd.ExecuteScalar())

        End Using

        Return count

    End Function


    ' ========================
    ' RESULTS UPLOADED COUNTER
    ' ========================
    Public Shared Function GetResultsUploaded() As Integer

        Dim count As Integer = 0

        Using con As MySqlConnection = DatabaseHelper.GetConnection()

            Dim cmd As New MySqlCommand(
            "SELECT COUNT(*) FROM results",
            con)

            ' No filter is applied, so this is the total of stored result rows, not a count of
            ' distinct students or courses.
            count = Convert.ToInt32(cmd.ExecuteScalar())

        End Using

        Return count

    End Function


    ' ========================
    ' TRANSCRIPTS GENERATED
    ' ========================
    Public Shared Function GetTranscriptsGenerated() As Integer

        Dim count As Integer = 0

        Using con As MySqlConnection = DatabaseHelper.GetConnection()

            Dim cmd As New MySqlCommand(
            "SELECT COUNT(*) FROM transcripts",
            con)

            ' Same pattern as the other counters; every transcripts row is counted.
            count = Convert.ToInt32(cmd.ExecuteScalar())

        End Using

        Return count

    End Function

End Class
