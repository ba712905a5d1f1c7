' Rows of the hospital, doctor and patient tables for the tests: a hospital, a department with its doctor,
' a patient and an admission. Re-seeding an existing code leaves the row as it is.
Public Class Seed

    ''' <summary>
    ''' Name defaults to "Hospital " plus the code, e.g. "Hospital PDAH". ON CONFLICT DO NOTHING
    ''' means a later call with other optional values does not change an existing row. A Nothing
    ''' dsAccessFrom is sent as SQL NULL by Site.Run.
    ''' </summary>
    Public Shared Sub Hospital(ByVal mhCode As String, Optional ByVal name As String = Nothing, Optional ByVal digitalBill As String = "N", Optional ByVal dsAccessFrom As Object = Nothing, Optional ByVal type As String = "H")
        Site.Exec("INSERT INTO hospital (MH_CODE, MHC_DESC, MHC_TYPE, MHC_ADDRESS1, MHC_ADDRESS2, MHC_PHONE, MHC_EMAIL, MHC_DIGITALBILL, MHD_DSACCESSFROM) " &
                  "VALUES (@p0, @p1, @p2, 'Main Road', 'Kochi', '0484 111222', 'info@hosp.test', @p3, @p4) ON CONFLICT DO NOTHING",
                  mhCode, If(name, "Hospital " & mhCode), type, digitalBill, dsAccessFrom)
    End Sub

    ' Inserts department D<doCode> (heading given or none), speciality S<doCode>, doctor type T<doCode> and the doctor.
    Public Shared Sub Doctor(ByVal doCode As String, ByVal mhCode As String, Optional ByVal name As String = Nothing, Optional ByVal deptDesc As String = "General Medicine", Optional ByVal deptHeading As String = Nothing, Optional ByVal qual As String = "MBBS, MD", Optional ByVal typeDesc As String = "Consultant", Optional ByVal speciality As String = "Medicine")
        ' The third column takes deptHeading, so an omitted heading is stored as NULL.
        Site.Exec("INSERT INTO department VALUES (@p0, @p1, @p2) ON CONFLICT DO NOTHING", "D" & doCode, deptDesc, deptHeading)
        Site.Exec("INSERT INTO speciality VALUES (@p0, @p1) ON CONFLICT DO NOTHING", "S" & doCode, speciality)
        Site.Exec("INSERT INTO doctor_type VALUES (@p0, @p1) ON CONFLICT DO NOTHING", "T" & doCode, typeDesc)
        ' Every code is derived from doCode, e.g. "G6TAS" gives department DG6TAS, speciality
        ' SG6TAS, type TG6TAS and registration REGG6TAS, so the doctor links to the three rows
        ' just inserted.
        Site.Exec("INSERT INTO doctor (DO_CODE, DOC_NAME, DOC_QUAL, DOC_REGNO, DT_CODE, DP_CODE, SP_CODE, MH_CODE) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7) ON CONFLICT DO NOTHING",
                  doCode, If(name, "Dr " & doCode), qual, "REG" & doCode, "T" & doCode, "D" & doCode, "S" & doCode, mhCode)
    End Sub

    Public Shared Sub Patient(ByVal ptNo As String, Optional ByVal name As String = Nothing, Optional ByVal sex As String = "M", Optional ByVal dob As Object = Nothing, Optional ByVal email As String = "pt@mail.test", Optional ByVal mobile As String = "9800000001")
        ' The insert is positional with no column list, so the arguments follow the patient
        ' table's column order: mobile (@p4) comes before email (@p5).
        Site.Exec("INSERT INTO patient VALUES (@p0, @p1, @p2, @p3, 'House 1', 'Street 2', 'Town 3', '0484 222333', @p4, @p5) ON CONFLICT DO NOTHING",
                  ptNo, If(name, "Patient " & ptNo), sex, If(dob, New Date(1980, 5, 1)), mobile, email)
    End Sub

    ' Returns the admission's INPATIENT_ID.
    Public Shared Function Admission(ByVal ipNo As String, ByVal ptNo As String, ByVal doCode As String, ByVal mhCode As String, Optional ByVal admitDate As Object = Nothing, Optional ByVal dischargeDate As Object = Nothing) As Integer
        Dim admit As Date = If(admitDate, New Date(2024, 3, 1, 10, 30, 0))
        ' @p5 fills the discharge, bill and release dates alike; by default that is five days
        ' after the admission time.
        Site.Exec("INSERT INTO inpatient (IP_NO, PT_NO, DO_CODE, MH_CODE, IPD_ADMITDATE, IPD_DISCHARGEDATE, IPD_BILLDATE, IPD_RELEASEDATE, IPC_NURSINGSTATION, IPC_BEDNO) " &
                  "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p5, @p5, 'Ward A', 'B-12') ON CONFLICT DO NOTHING",
                  ipNo, ptNo, doCode, mhCode, admit, If(dischargeDate, admit.AddDays(5)))
        ' The id is read back by IP_NO instead of RETURNING, so it is still found when ON CONFLICT
        ' skipped the insert.
        Return CInt(Site.Scalar("SELECT INPATIENT_ID FROM inpatient WHERE IP_NO = @p0", ipNo))
    End Function

    ' All four at once from one prefix: hospital <p>H, doctor <p>DR, patient <p>PT, admission <p>IP.
    Public Shared Function All(ByVal prefix As String, Optional ByVal admitDate As Object = Nothing) As Integer
        ' Each row is inserted before the rows that carry its code: the hospital before the
        ' doctor, and all three before the admission.
        Hospital(prefix & "H")
        Doctor(prefix & "DR", prefix & "H")
        Patient(prefix & "PT")
        Return Admission(prefix & "IP", prefix & "PT", prefix & "DR", prefix & "H", admitDate)
    End Function

End Class
