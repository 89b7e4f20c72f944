' Copies one value from a source DAO field into a target DAO field, converting it when the two
' fields differ. Initialize must run first: it keeps both fields and records whether their types
' differ and whether the source is larger. TransferData then uses those flags to choose a plain
' copy, a cast to the target type, or a cut to the target size. Only failed type conversions are
' passed to HandleNonFatalError.
Option Explicit On

Imports DAO = Microsoft.Office.Interop.Access.Dao
Imports Microsoft.Office.Interop.Access.Dao.DataTypeEnum

Friend Class FieldBinding

    Private m_fieldSource As DAO.Field
    Private m_fieldTarget As DAO.Field
    Private m_bTypeChanged As Boolean
    Private m_bLenChanged As Boolean


    Public Sub Initialize(ByRef srcField As DAO.Field, ByRef tgtField As DAO.Field)

        m_fieldSource = srcField
        m_fieldTarget = tgtField

        ' Any type mismatch at all, even dbInteger to dbLong, sends TransferData down the cast
        ' path.
        m_bTypeChanged = m_fieldSource.Type <> m_fieldTarget.Type
        ' Only a larger source sets this; for example, a size of 50 into 20 is true, while 20 into
        ' 50 is false and gets a plain copy.
        m_bLenChanged = m_fieldSource.Size > m_fieldTarget.Size

    End Sub

    Public Sub TransferData()

        ' Later errors do not stop the method; Err keeps the failure for the check after the
        ' casts.
        On Error Resume Next

        ' No type conversion needed
        If m_bTypeChanged = False And m_bLenChanged = False Then

            m_fieldTarget.Value = m_fieldSource.Value


        Else
            ' Do data type conversions

            ' Data types changed
            If m_bTypeChanged Then

                ' A target type not listed here is copied as is; a failed copy is reported below.
                If IsDBNull(m_fieldSource.Value) Then
                    ' Nulls are copied straight across without a cast.
                    m_fieldTarget.Value = m_fieldSource.Value
                Else
                    ' For example, text "12" into a dbLong target becomes 12 through CInt, while
                    ' non-numeric text raises an error that is reported below.
                    Select Case m_fieldTarget.Type
                        Case dbText
                            m_fieldTarget.Value = CStr(m_fieldSource.Value)

                        Case dbBoolean
                            m_fieldTarget.Value = CBool(m_fieldSource.Value)

                        Case dbInteger
                            m_fieldTarget.Value = CShort(m_fieldSource.Value)

                        Case dbLong
                            m_fieldTarget.Value = CInt(m_fieldSource.Value)

                        Case dbByte
                            m_fieldTarget.Value = CByte(m_fieldSource.Value)

                        Case dbSingle
                            m_fieldTarget.Value = CSng(m_fieldSource.Value)

                        Case dbDouble
                            m_fieldTarget.Value = CDbl(m_fieldSource.Value)

                        Case dbDate
                            m_fieldTarget.Value = CDate(m_fieldSource.Value)

                        Case Else
                            m_fieldTarget.Value = m_fieldSource.Value

                    End Select
                End If

                ' Only this branch checks Err, so errors from the plain copy or the truncation are
                ' not reported.
                If Err.Number Then
                    Err.Clear()
                    HandleNonFatalError("The value in [" & m_fieldSource.SourceTable & "." & m_fieldSource.Name & _
                                        "] could not be automatically converted to the " & _
                                        "new format. When the conversion completes, please use " & _
                                        "Database Programming to manually set this value.", " Contact Technical Support if needed.")
                End If

            Else
                ' len's changed on same type, is text only

                m_fieldTarget.Value = Left(m_fieldSource.Value, m_fieldTarget.Size)

            End If

        End If

        Exit Sub

    End Sub

End Class
