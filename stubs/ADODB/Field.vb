' Stand-in for the COM ADODB interop (Interop.ADODB.dll), backed by SQLite through Mono.Data.Sqlite.
' Field: one column of the current row. Besides Value, a Field used bare works as its value: ToString,
' IConvertible (CStr/CLng/CDate/IsNumeric), IFormattable (String.Format "{0:yyyy-M-d}") and the VB operators.
Imports Microsoft.VisualBasic.CompilerServices

Namespace ADODB

    Public Class Field
        Implements IConvertible, IFormattable

        Private ReadOnly _rs As Recordset
        Private ReadOnly _i As Integer

        Friend Sub New(ByVal rs As Recordset, ByVal i As Integer)
            _rs = rs
            _i = i
        End Sub

        Public Property Value As Object
            Get
                Return _rs.GetValue(_i)
            End Get
            Set(ByVal v As Object)
                _rs.SetValue(_i, v)
            End Set
        End Property

        Public ReadOnly Property Name As String
            Get
                Return _rs.FieldName(_i)
            End Get
        End Property

        Public ReadOnly Property Type As DataTypeEnum
            Get
                Dim t As System.Type = _rs.FieldType(_i)
                Select Case System.Type.GetTypeCode(t)
                    Case TypeCode.Boolean : Return DataTypeEnum.adBoolean
                    Case TypeCode.Byte : Return DataTypeEnum.adTinyInt
                    Case TypeCode.Int16 : Return DataTypeEnum.adSmallInt
                    ' Long columns report adInteger here, whereas ADO reports adBigInt for 8-byte
                    ' integer columns.
                    Case TypeCode.Int32, TypeCode.Int64 : Return DataTypeEnum.adInteger
                    Case TypeCode.Single : Return DataTypeEnum.adSingle
                    Case TypeCode.Double : Return DataTypeEnum.adDouble
                    Case TypeCode.Decimal : Return DataTypeEnum.adNumeric
                    Case TypeCode.DateTime : Return DataTypeEnum.adDBTimeStamp
                    Case TypeCode.String : Return DataTypeEnum.adVarWChar
                End Select
                If t Is GetType(Byte()) Then Return DataTypeEnum.adLongVarBinary
                If t Is GetType(Guid) Then Return DataTypeEnum.adGUID
                Return DataTypeEnum.adVariant
            End Get
        End Property

        ''' <summary>The value as text; "" for NULL.</summary>
        Public Overrides Function ToString() As String
            Dim v As Object = Value
            If v Is Nothing OrElse v Is DBNull.Value Then Return ""
            Return Conversions.ToString(v)
        End Function

        Public Overloads Function ToString(ByVal format As String, ByVal provider As IFormatProvider) As String Implements IFormattable.ToString
            Dim f As IFormattable = TryCast(Value, IFormattable)
            If f IsNot Nothing Then Return f.ToString(format, provider)
            Return ToString()
        End Function

        Private Function ToString1(ByVal p As IFormatProvider) As String Implements IConvertible.ToString
            Return ToString()
        End Function

        ' NULL converts as "" (so CStr of a NULL field is "")
        Private ReadOnly Property Conv As IConvertible
            Get
                Dim v As Object = Value
                ' CStr of a NULL field gives "" here. With ADO the NULL Value is DBNull, which
                ' CStr rejects with an InvalidCastException.
                If v Is Nothing OrElse v Is DBNull.Value Then Return ""
                Return If(TryCast(v, IConvertible), CType(v.ToString(), IConvertible))
            End Get
        End Property

        Private Function GetTypeCode() As TypeCode Implements IConvertible.GetTypeCode
            Return Conv.GetTypeCode()
        End Function

        Private Function ToType(ByVal t As System.Type, ByVal p As IFormatProvider) As Object Implements IConvertible.ToType
            Return Conv.ToType(t, p)
        End Function

        Private Function ToBoolean(ByVal p As IFormatProvider) As Boolean Implements IConvertible.ToBoolean
            Return Conv.ToBoolean(p)
        End Function
        Private Function ToChar(ByVal p As IFormatProvider) As Char Implements IConvertible.ToChar
            Return Conv.ToChar(p)
        End Function
        Private Function ToSByte(ByVal p As IFormatProvider) As SByte Implements IConvertible.ToSByte
            Return Conv.ToSByte(p)
        End Function
        Private Function ToByte(ByVal p As IFormatProvider) As Byte Implements IConvertible.ToByte
            Return Conv.ToByte(p)
        End Function
        Private Function ToInt16(ByVal p As IFormatProvider) As Short Implements IConvertible.ToInt16
            Return Conv.ToInt16(p)
        End Function
        Private Function ToUInt16(ByVal p As IFormatProvider) As UShort Implements IConvertible.ToUInt16
            Return Conv.ToUInt16(p)
        End Function
        Private Function ToInt32(ByVal p As IFormatProvider) As Integer Implements IConvertible.ToInt32
            Return Conv.ToInt32(p)
        End Function
        Private Function ToUInt32(ByVal p As IFormatProvider) As UInteger Implements IConvertible.ToUInt32
            Return Conv.ToUInt32(p)
        End Function
        Private Function ToInt64(ByVal p As IFormatProvider) As Long Implements IConvertible.ToInt64
            Return Conv.ToInt64(p)
        End Function
        Private Function ToUInt64(ByVal p As IFormatProvider) As ULong Implements IConvertible.ToUInt64
            Return Conv.ToUInt64(p)
        End Function
        Private Function ToSingle(ByVal p As IFormatProvider) As Single Implements IConvertible.ToSingle
            Return Conv.ToSingle(p)
        End Function
        Private Function ToDouble(ByVal p As IFormatProvider) As Double Implements IConvertible.ToDouble
            Return Conv.ToDouble(p)
        End Function
        Private Function ToDecimal(ByVal p As IFormatProvider) As Decimal Implements IConvertible.ToDecimal
            Return Conv.ToDecimal(p)
        End Function
        Private Function ToDateTime(ByVal p As IFormatProvider) As Date Implements IConvertible.ToDateTime
            Return Conv.ToDateTime(p)
        End Function

        Private Shared Function V(ByVal o As Object) As Object
            If TypeOf o Is Field Then o = DirectCast(o, Field).Value
            ' NULL becomes Nothing before the VB operators below run, so a NULL field equals ""
            ' and 0 here and adds like 0. With ADO, comparing or doing arithmetic on a NULL Value
            ' meets DBNull, which these operators reject with an InvalidCastException.
            If o Is DBNull.Value Then Return Nothing
            Return o
        End Function

        Public Shared Operator =(ByVal a As Field, ByVal b As Object) As Object
            Return Operators.CompareObjectEqual(V(a), V(b), False)
        End Operator
        Public Shared Operator =(ByVal a As Object, ByVal b As Field) As Object
            Return Operators.CompareObjectEqual(V(a), V(b), False)
        End Operator
        Public Shared Operator =(ByVal a As Field, ByVal b As Field) As Object
            Return Operators.CompareObjectEqual(V(a), V(b), False)
        End Operator
        Public Shared Operator <>(ByVal a As Field, ByVal b As Object) As Object
            Return Operators.CompareObjectNotEqual(V(a), V(b), False)
        End Operator
        Public Shared Operator <>(ByVal a As Object, ByVal b As Field) As Object
            Return Operators.CompareObjectNotEqual(V(a), V(b), False)
        End Operator
        Public Shared Operator <>(ByVal a As Field, ByVal b As Field) As Object
            Return Operators.CompareObjectNotEqual(V(a), V(b), False)
        End Operator
        Public Shared Operator <(ByVal a As Field, ByVal b As Object) As Object
            Return Operators.CompareObjectLess(V(a), V(b), False)
        End Operator
        Public Shared Operator <(ByVal a As Object, ByVal b As Field) As Object
            Return Operators.CompareObjectLess(V(a), V(b), False)
        End Operator
        Public Shared Operator <(ByVal a As Field, ByVal b As Field) As Object
            Return Operators.CompareObjectLess(V(a), V(b), False)
        End Operator
        Public Shared Operator >(ByVal a As Field, ByVal b As Object) As Object
            Return Operators.CompareObjectGreater(V(a), V(b), False)
        End Operator
        Public Shared Operator >(ByVal a As Object, ByVal b As Field) As Object
            Return Operators.CompareObjectGreater(V(a), V(b), False)
        End Operator
        Public Shared Operator >(ByVal a As Field, ByVal b As Field) As Object
            Return Operators.CompareObjectGreater(V(a), V(b), False)
        End Operator
        Public Shared Operator <=(ByVal a As Field, ByVal b As Object) As Object
            Return Operators.CompareObjectLessEqual(V(a), V(b), False)
        End Operator
        Public Shared Operator <=(ByVal a As Object, ByVal b As Field) As Object
            Return Operators.CompareObjectLessEqual(V(a), V(b), False)
        End Operator
        Public Shared Operator <=(ByVal a As Field, ByVal b As Field) As Object
            Return Operators.CompareObjectLessEqual(V(a), V(b), False)
        End Operator
        Public Shared Operator >=(ByVal a As Field, ByVal b As Object) As Object
            Return Operators.CompareObjectGreaterEqual(V(a), V(b), False)
        End Operator
        Public Shared Operator >=(ByVal a As Object, ByVal b As Field) As Object
            Return Operators.CompareObjectGreaterEqual(V(a), V(b), False)
        End Operator
        Public Shared Operator >=(ByVal a As Field, ByVal b As Field) As Object
            Return Operators.CompareObjectGreaterEqual(V(a), V(b), False)
        End Operator
        Public Shared Operator +(ByVal a As Field, ByVal b As Object) As Object
            Return Operators.AddObject(V(a), V(b))
        End Operator
        Public Shared Operator +(ByVal a As Object, ByVal b As Field) As Object
            Return Operators.AddObject(V(a), V(b))
        End Operator
        Public Shared Operator +(ByVal a As Field, ByVal b As Field) As Object
            Return Operators.AddObject(V(a), V(b))
        End Operator
        Public Shared Operator -(ByVal a As Field, ByVal b As Object) As Object
            Return Operators.SubtractObject(V(a), V(b))
        End Operator
        Public Shared Operator -(ByVal a As Object, ByVal b As Field) As Object
            Return Operators.SubtractObject(V(a), V(b))
        End Operator
        Public Shared Operator -(ByVal a As Field, ByVal b As Field) As Object
            Return Operators.SubtractObject(V(a), V(b))
        End Operator
        Public Shared Operator *(ByVal a As Field, ByVal b As Object) As Object
            Return Operators.MultiplyObject(V(a), V(b))
        End Operator
        Public Shared Operator *(ByVal a As Object, ByVal b As Field) As Object
            Return Operators.MultiplyObject(V(a), V(b))
        End Operator
        Public Shared Operator *(ByVal a As Field, ByVal b As Field) As Object
            Return Operators.MultiplyObject(V(a), V(b))
        End Operator
        Public Shared Operator /(ByVal a As Field, ByVal b As Object) As Object
            Return Operators.DivideObject(V(a), V(b))
        End Operator
        Public Shared Operator /(ByVal a As Object, ByVal b As Field) As Object
            Return Operators.DivideObject(V(a), V(b))
        End Operator
        Public Shared Operator /(ByVal a As Field, ByVal b As Field) As Object
            Return Operators.DivideObject(V(a), V(b))
        End Operator
        Public Shared Operator \(ByVal a As Field, ByVal b As Object) As Object
            Return Operators.IntDivideObject(V(a), V(b))
        End Operator
        Public Shared Operator \(ByVal a As Object, ByVal b As Field) As Object
            Return Operators.IntDivideObject(V(a), V(b))
        End Operator
        Public Shared Operator \(ByVal a As Field, ByVal b As Field) As Object
            Return Operators.IntDivideObject(V(a), V(b))
        End Operator
        Public Shared Operator Mod(ByVal a As Field, ByVal b As Object) As Object
            Return Operators.ModObject(V(a), V(b))
        End Operator
        Public Shared Operator Mod(ByVal a As Object, ByVal b As Field) As Object
            Return Operators.ModObject(V(a), V(b))
        End Operator
        Public Shared Operator Mod(ByVal a As Field, ByVal b As Field) As Object
            Return Operators.ModObject(V(a), V(b))
        End Operator
        Public Shared Operator &(ByVal a As Field, ByVal b As Object) As Object
            Return Operators.ConcatenateObject(V(a), V(b))
        End Operator
        Public Shared Operator &(ByVal a As Object, ByVal b As Field) As Object
            Return Operators.ConcatenateObject(V(a), V(b))
        End Operator
        Public Shared Operator &(ByVal a As Field, ByVal b As Field) As Object
            Return Operators.ConcatenateObject(V(a), V(b))
        End Operator
        Public Shared Operator And(ByVal a As Field, ByVal b As Object) As Object
            Return Operators.AndObject(V(a), V(b))
        End Operator
        Public Shared Operator And(ByVal a As Object, ByVal b As Field) As Object
            Return Operators.AndObject(V(a), V(b))
        End Operator
        Public Shared Operator And(ByVal a As Field, ByVal b As Field) As Object
            Return Operators.AndObject(V(a), V(b))
        End Operator
        Public Shared Operator Or(ByVal a As Field, ByVal b As Object) As Object
            Return Operators.OrObject(V(a), V(b))
        End Operator
        Public Shared Operator Or(ByVal a As Object, ByVal b As Field) As Object
            Return Operators.OrObject(V(a), V(b))
        End Operator
        Public Shared Operator Or(ByVal a As Field, ByVal b As Field) As Object
            Return Operators.OrObject(V(a), V(b))
        End Operator
        Public Shared Operator Not(ByVal a As Field) As Object
            Return Operators.NotObject(V(a))
        End Operator
        Public Shared Operator -(ByVal a As Field) As Object
            Return Operators.NegateObject(V(a))
        End Operator
        Public Shared Operator IsTrue(ByVal a As Field) As Boolean
            ' A NULL field tests as False here, since Nothing converts to False. Converting ADO's
            ' DBNull Value to Boolean throws instead.
            Return Conversions.ToBoolean(V(a))
        End Operator
        Public Shared Operator IsFalse(ByVal a As Field) As Boolean
            Return Not Conversions.ToBoolean(V(a))
        End Operator
    End Class

End Namespace
