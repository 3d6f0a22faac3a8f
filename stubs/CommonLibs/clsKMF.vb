' Stand-in for the maker's common library clsKMF: looks up a customer of the KMF master by its card
' code CCD.
Imports Oracle.DataAccess.Client

Namespace clsKMF

    Public Structure KMF項目
        Public mlngCD As Long
    End Structure

    Public Class mclsKMF
        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mintKaisya As Integer
        Public mudtKMF(0) As KMF項目

        Public Sub sub顧客_Clear_All()
            ReDim mudtKMF(0)
        End Sub

        ''' <summary>Reads the customer of mintKaisya with card code lngCCD into slot 0; False when there is none.</summary>
        Public Function fncGetByCCD(ByVal lngCCD As Long) As Boolean
            Using cmd As OracleCommand = mcnnMate.CreateCommand()
                cmd.CommandText = "SELECT CD FROM KMF WHERE KAISYA = :KAISYA AND CCD = :CCD"
                cmd.Parameters.Add(New OracleParameter("KAISYA", OracleDbType.Int32, mintKaisya, System.Data.ParameterDirection.Input))
                cmd.Parameters.Add(New OracleParameter("CCD", OracleDbType.Int64, lngCCD, System.Data.ParameterDirection.Input))
                Dim rdr As OracleDataReader = cmd.ExecuteReader()
                If Not rdr.Read() Then Return False
                mudtKMF(0).mlngCD = CLng(rdr("CD"))
                rdr.Close()
                Return True
            End Using
        End Function
    End Class

End Namespace
