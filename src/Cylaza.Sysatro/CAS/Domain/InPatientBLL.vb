' Reads one in-patient's admission data: the admission joined to its patient and admitting doctor,
' the patient's admission numbers, and the newest surgery date. Each method runs one parameterized
' query through Core.DataAccess.GetDataTable and returns that table as it is, so calls share no
' state and may come in any order.
Namespace Cylaza.Sysatro.CAS.Domain

    Public Class InPatientBLL

        ' The admission with its patient (age at admission) and admitting doctor.
        Public Function GetInPatientInfo(ByVal ipNo As String) As DataTable
            ' The admit date is cast to date so its time of day does not shift the age; age() is
            ' split into whole years, months and days. A missing doctor leaves DoctorName null,
            ' but an admission with no patient row returns nothing.
            Return Core.DataAccess.GetDataTable("SELECT i.INPATIENT_ID AS InPatient_ID, i.IP_NO, i.MH_CODE, p.PTC_SEX AS Sex," &
                " date_part('year', age(i.IPD_ADMITDATE::date, p.PTD_DOB))::integer AS YearAge," &
                " date_part('month', age(i.IPD_ADMITDATE::date, p.PTD_DOB))::integer AS MonthAge," &
                " date_part('day', age(i.IPD_ADMITDATE::date, p.PTD_DOB))::integer AS DayAge," &
                " p.PTC_NAME AS PatientName, p.PTD_DOB, p.PTC_LOPHONE, p.PTC_MOBILE, p.PTC_EMAIL," &
                " p.PTC_ADDRESS1 AS address1, p.PTC_ADDRESS2 AS address2, COALESCE(p.PTC_ADDRESS3, '') AS address3," &
                " i.IPD_ADMITDATE AS AdmitDate, i.IPD_DISCHARGEDATE AS DischargeDate, i.IPD_BILLDATE AS BillDate," &
                " i.IPD_RELEASEDATE AS ActualReleaseDate, d.DOC_NAME AS DoctorName, d.DOC_QUAL AS doc_qual," &
                " i.IPC_NURSINGSTATION AS NursingStation, i.IPC_BEDNO AS BedNo" &
                " FROM inpatient i JOIN patient p ON p.PT_NO = i.PT_NO LEFT JOIN doctor d ON d.DO_CODE = i.DO_CODE" &
                " WHERE i.IP_NO = @p0", ipNo)
        End Function

        ' The patient's admissions, newest first.
        Public Function GetPatientAdmissonsList(ByVal ptNo As String) As DataTable
            ' Admissions with the same admit date come in no fixed order.
            Return Core.DataAccess.GetDataTable("SELECT IP_NO FROM inpatient WHERE PT_NO = @p0 ORDER BY IPD_ADMITDATE DESC", ptNo)
        End Function

        ' The admission's latest surgery date.
        Public Function GetSurgeryDate(ByVal inPatientId As String) As DataTable
            ' PostgreSQL casts the string id to integer, so a non-numeric id fails the query;
            ' LIMIT 1 gives one row or none.
            Return Core.DataAccess.GetDataTable("SELECT SUD_DATE AS SurDate FROM inpatient_surgery WHERE INPATIENT_ID = @p0::integer" &
                " ORDER BY SUD_DATE DESC LIMIT 1", inPatientId)
        End Function

    End Class

End Namespace
