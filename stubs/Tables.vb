' Stand-in for the outside table classes that MT0601B creates (see README.md): SYSTM and SNAME
' read their rows from PostgreSQL; the others only hold the shared connection.
Namespace clsSYSTM
    Public Structure udtSYSTM
        Public mintKAISYA, mintHASU, mintTADENGYO, mintIDDENGYO, mintSIDENGYO As Integer
    End Structure

    Public Class mclsSYSTM : Inherits clsCommDB.mclsTable
        Public mudtSYSTM() As udtSYSTM

        Public Sub subシステム_Clear_All()
            ReDim mudtSYSTM(0)
        End Sub

        ''' <summary>
        ''' Reads the system row of mudtSYSTM(0).mintKAISYA. False when there is none.
        ''' </summary>
        Public Function fncシステム_get() As Boolean
            Using cmd As New NpgsqlCommand("SELECT HASU, TADENGYO, IDDENGYO, SIDENGYO FROM SYSTM WHERE KAISYA = @KAISYA", mcnnMate)
                cmd.Parameters.AddWithValue("KAISYA", mudtSYSTM(0).mintKAISYA)
                Using rdr As NpgsqlDataReader = cmd.ExecuteReader()
                    If rdr.Read() = False Then Return False
                    mudtSYSTM(0).mintHASU = rdr.GetInt32(0)
                    mudtSYSTM(0).mintTADENGYO = rdr.GetInt32(1)
                    mudtSYSTM(0).mintIDDENGYO = rdr.GetInt32(2)
                    mudtSYSTM(0).mintSIDENGYO = rdr.GetInt32(3)
                End Using
            End Using
            Return True
        End Function
    End Class
End Namespace

Namespace clsSNAME
    Public Structure udtSNAME
        Public mintKAISYA, mintMAIN As Integer
        Public mlngSUB As Long
        Public mdecVALUE1, mdecVALUE2 As Decimal
    End Structure

    Public Class mclsSNAME : Inherits clsCommDB.mclsTable
        Public mudtSNAME(0) As udtSNAME

        ''' <summary>
        ''' Reads VALUE1 and VALUE2 of the row for KAISYA, MAIN and SUB. False when there is none.
        ''' </summary>
        Public Function fncその他名_get() As Boolean
            Using cmd As New NpgsqlCommand("SELECT VALUE1, VALUE2 FROM SNAME WHERE KAISYA = @KAISYA AND MAIN = @MAIN AND SUB = @SUB", mcnnMate)
                cmd.Parameters.AddWithValue("KAISYA", mudtSNAME(0).mintKAISYA)
                cmd.Parameters.AddWithValue("MAIN", mudtSNAME(0).mintMAIN)
                cmd.Parameters.AddWithValue("SUB", mudtSNAME(0).mlngSUB)
                Using rdr As NpgsqlDataReader = cmd.ExecuteReader()
                    If rdr.Read() = False Then Return False
                    mudtSNAME(0).mdecVALUE1 = rdr.GetDecimal(0)
                    mudtSNAME(0).mdecVALUE2 = rdr.GetDecimal(1)
                End Using
            End Using
            Return True
        End Function
    End Class
End Namespace

Namespace clsSYOHN
    Public Class mclsSYOHN : Inherits clsCommDB.mclsTable
        Public mintSyohnTenpoLock As Integer
    End Class
End Namespace

Namespace clsHACF : Public Class mclsHACF : Inherits clsCommDB.mclsTable : End Class : End Namespace
Namespace clsTNAT : Public Class ClsTNAT : Inherits clsCommDB.mclsTable : End Class : End Namespace
Namespace clsIDOT : Public Class ClsIDOT : Inherits clsCommDB.mclsTable : End Class : End Namespace
Namespace clsSITZ : Public Class ClsSITZ : Inherits clsCommDB.mclsTable : End Class : End Namespace
Namespace clsURTZ : Public Class ClsURTZ : Inherits clsCommDB.mclsTable : End Class : End Namespace
Namespace clsTENPO : Public Class mclsTENPO : Inherits clsCommDB.mclsTable : End Class : End Namespace
Namespace clsSIIRE : Public Class mclsSIIRE : Inherits clsCommDB.mclsTable : End Class : End Namespace
Namespace clsBUMON : Public Class mclsBUMON : Inherits clsCommDB.mclsTable : End Class : End Namespace
Namespace clsSETMF : Public Class mclsSETMF : Inherits clsCommDB.mclsTable : End Class : End Namespace
Namespace clsSYOHN_H : Public Class mclsSYOHN_H : Inherits clsCommDB.mclsTable : End Class : End Namespace
Namespace clsTAXMF : Public Class mclsTAXMF : Inherits clsCommDB.mclsTable : End Class : End Namespace
Namespace clsMAKER : Public Class mclsMAKER : Inherits clsCommDB.mclsTable : End Class : End Namespace
Namespace clsHACY : Public Class ClsHACY : Inherits clsCommDB.mclsTable : End Class : End Namespace
Namespace clsHINBAN : Public Class mclsHINBAN : Inherits clsCommDB.mclsTable : End Class : End Namespace
Namespace clsKMF : Public Class mclsKMF : Inherits clsCommDB.mclsTable : End Class : End Namespace

Namespace cls共通
    Public Class mclsTAX : End Class
    Public Class mClsＪＡＮ管理 : End Class
    Public Class mcls4Out5in : End Class
End Namespace
