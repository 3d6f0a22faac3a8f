' Stand-in for the maker's common library clsSNAME: looks up one row of the SNAME (other names)
' master by company, main code and sub code.
Imports Oracle.DataAccess.Client

Namespace clsSNAME

    Public Structure SNAME項目
        Public mintKAISYA As Integer
        Public mintMAIN As Integer
        Public mlngSUB As Long
        Public mdecVALUE1 As Decimal
        Public mdecVALUE2 As Decimal
    End Structure

    Public Class mclsSNAME
        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mudtSNAME(0) As SNAME項目

        ''' <summary>Reads the row keyed by slot 0 into slot 0; False when there is none.</summary>
        Public Function fncその他名_get() As Boolean
            Using cmd As OracleCommand = mcnnMate.CreateCommand()
                cmd.CommandText = "SELECT NVL(VALUE1, 0) AS VALUE1, NVL(VALUE2, 0) AS VALUE2 FROM SNAME WHERE KAISYA = :KAISYA AND MAIN = :MAIN AND SUB = :SUB"
                cmd.Parameters.Add(New OracleParameter("KAISYA", OracleDbType.Int32, mudtSNAME(0).mintKAISYA, System.Data.ParameterDirection.Input))
                cmd.Parameters.Add(New OracleParameter("MAIN", OracleDbType.Int32, mudtSNAME(0).mintMAIN, System.Data.ParameterDirection.Input))
                cmd.Parameters.Add(New OracleParameter("SUB", OracleDbType.Int64, mudtSNAME(0).mlngSUB, System.Data.ParameterDirection.Input))
                Dim rdr As OracleDataReader = cmd.ExecuteReader()
                If Not rdr.Read() Then Return False
                mudtSNAME(0).mdecVALUE1 = CDec(rdr("VALUE1"))
                mudtSNAME(0).mdecVALUE2 = CDec(rdr("VALUE2"))
                rdr.Close()
                Return True
            End Using
        End Function
    End Class

End Namespace
