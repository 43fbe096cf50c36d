/*
 * Describes a column's data type as one OleDbType value plus three pieces of state: whether it is
 * long, whether it is fixed length, and how many arguments it takes. The constructor and the
 * SqlDbType, DbType and SqlTypeName setters fill that state. The getters, GetStdOleDbType and Type
 * translate it back into framework OLE DB, SQL Server, DbType and .NET terms. Each translation is
 * a switch over the stored type, and within the WSTR and BYTES cases the long flag is tested
 * before the fixed flag. A stored type that a given switch does not list makes that getter throw
 * InvalidOperationException naming the type.
 */
using System;
using System.Data.OleDb;

namespace Dallerex.Data
{
  public class DbColumnType
  {
    /// <summary>
    /// True for the unbounded forms such as image and ntext; wherever a switch looks at both flags,
    /// this one decides first.
    /// </summary>
    protected bool m_bLong = false;
    /// <summary>
    /// Argument count: 0 for most types, 1 for sized WSTR or BYTES, 2 for NUMERIC as set by the
    /// constructor and the DbType setter. Nothing else in this class reads it.
    /// </summary>
    protected int m_nArgs = 0;
    /// <summary>
    /// Inside namespace Dallerex.Data the name OleDbType resolves to Dallerex.Data.OleDbType, not
    /// System.Data.OleDb.OleDbType, because enclosing namespace members win over using directives.
    /// The default instance is a fixed, non-long I4 with no arguments.
    /// </summary>
    protected OleDbType m_type = OleDbType.I4;
    /// <summary>
    /// Separates the fixed-length forms (nchar, binary) from the variable ones (nvarchar,
    /// varbinary).
    /// </summary>
    protected bool m_bFixed = true;

    public DbColumnType()
    {
    }

    /// <summary>
    /// The argument count is derived from the type, not passed in. WSTR or BYTES get 1 unless long,
    /// NUMERIC gets 2, and every other type 0. For example, (WSTR, false, false) gives a variable
    /// string with one argument, while (WSTR, false, true) gives none.
    /// </summary>
    public DbColumnType( OleDbType oleDbType, bool bFixed, bool bLong )
    {
      m_type = oleDbType;
      m_bFixed = bFixed;
      m_bLong = bLong;
      m_nArgs = 0;
      if ( oleDbType == OleDbType.WSTR || oleDbType == OleDbType.BYTES )
      {
        if ( !bLong )
          m_nArgs = 1;
      }
      else if ( oleDbType == OleDbType.NUMERIC )
        m_nArgs = 2;
    }

    public OleDbType OleDbType
    {
      get
      {
        return m_type;
      }
    }

    /// <summary>
    /// For WSTR, long gives LongVarWChar, otherwise fixed gives WChar, otherwise VarWChar. BYTES
    /// ignores the fixed flag and gives VarBinary unless long. This switch also covers DATE,
    /// DBDATE, DBTIME, DECIMAL and I1, which the other getters lack.
    /// </summary>
    public System.Data.OleDb.OleDbType GetStdOleDbType()
    {
      switch ( m_type )
      {
        case Dallerex.Data.OleDbType.BOOL:
          return System.Data.OleDb.OleDbType.Boolean;
        case Dallerex.Data.OleDbType.BYTES:
          if ( m_bLong )
            return System.Data.OleDb.OleDbType.LongVarBinary;
          return System.Data.OleDb.OleDbType.VarBinary;
        case Dallerex.Data.OleDbType.CY:
          return System.Data.OleDb.OleDbType.Currency;
        case Dallerex.Data.OleDbType.DATE:
          return System.Data.OleDb.OleDbType.Date;
        case Dallerex.Data.OleDbType.DBDATE:
          return System.Data.OleDb.OleDbType.DBDate;
        case Dallerex.Data.OleDbType.DBTIME:
          return System.Data.OleDb.OleDbType.DBTime;
        case Dallerex.Data.OleDbType.DBTIMESTAMP:
          return System.Data.OleDb.OleDbType.DBTimeStamp;
        case Dallerex.Data.OleDbType.DECIMAL:
          return System.Data.OleDb.OleDbType.Decimal;
        case Dallerex.Data.OleDbType.GUID:
          return System.Data.OleDb.OleDbType.Guid;
        case Dallerex.Data.OleDbType.UI1:
          return System.Data.OleDb.OleDbType.UnsignedTinyInt;
        case Dallerex.Data.OleDbType.I1:
          return System.Data.OleDb.OleDbType.TinyInt;
        case Dallerex.Data.OleDbType.I2:
          return System.Data.OleDb.OleDbType.SmallInt;
        case Dallerex.Data.OleDbType.I4:
          return System.Data.OleDb.OleDbType.Integer;
        case Dallerex.Data.OleDbType.I8:
          return System.Data.OleDb.OleDbType.BigInt;
        case Dallerex.Data.OleDbType.NUMERIC:
          return System.Data.OleDb.OleDbType.Numeric;
        case Dallerex.Data.OleDbType.R4:
          return System.Data.OleDb.OleDbType.Single;
        case Dallerex.Data.OleDbType.R8:
          return System.Data.OleDb.OleDbType.Double;
        case Dallerex.Data.OleDbType.WSTR:
          if ( m_bLong )
            return System.Data.OleDb.OleDbType.LongVarWChar;
          if ( m_bFixed )
            return System.Data.OleDb.OleDbType.WChar;
          return System.Data.OleDb.OleDbType.VarWChar;
        default:
          throw new System.InvalidOperationException( "Failed to map type: " + m_type.ToString() );
      }
    }

    public bool IsLong
    {
      get
      {
        return m_bLong;
      }
    }

    public bool IsFixed
    {
      get
      {
        return m_bFixed;
      }
    }

    /// <summary>
    /// Reports the count set by the constructor or the last setter; reading it has no side effects.
    /// </summary>
    public int NumArgs
    {
      get
      {
        return m_nArgs;
      }
    }

    /// <summary>
    /// Gives the .NET type that a value of this column holds. CY and NUMERIC both map to decimal,
    /// and BYTES maps to byte[] whatever its flags. DATE, DBDATE, DBTIME, DECIMAL and I1 have no
    /// case here and throw, although GetStdOleDbType maps them.
    /// </summary>
    public Type Type
    {
      get
      {
        switch ( m_type )
        {
          case Dallerex.Data.OleDbType.BOOL:
            return typeof( bool );
          case Dallerex.Data.OleDbType.BYTES:
            return typeof( byte[] );
          case Dallerex.Data.OleDbType.CY:
            return typeof( decimal );
          case Dallerex.Data.OleDbType.DBTIMESTAMP:
            return typeof( DateTime );
          case Dallerex.Data.OleDbType.GUID:
            return typeof( Guid );
          case Dallerex.Data.OleDbType.I2:
            return typeof( Int16 );
          case Dallerex.Data.OleDbType.I4:
            return typeof( int );
          case Dallerex.Data.OleDbType.I8:
            return typeof( Int64 );
          case Dallerex.Data.OleDbType.R4:
            return typeof( float );
          case Dallerex.Data.OleDbType.R8:
            return typeof( double );
          case Dallerex.Data.OleDbType.UI1:
            return typeof( byte );
          case Dallerex.Data.OleDbType.WSTR:
            return typeof( string );
          case Dallerex.Data.OleDbType.NUMERIC:
            return typeof( decimal );
          default:
            throw new System.InvalidOperationException( "Cannot convert to .NET type: " + m_type.ToString() );
        }
      }
    }

    /// <summary>
    /// Getter: long is tested first, so a long WSTR reads as NText even when the fixed flag is
    /// still true. Otherwise fixed picks NChar or Binary, and not fixed picks NVarChar or
    /// VarBinary. DATE and I1 are not listed and throw.
    /// </summary>
    public System.Data.SqlDbType SqlDbType
    {
      get
      {
        switch ( m_type )
        {
          case Dallerex.Data.OleDbType.BOOL:
            return System.Data.SqlDbType.Bit;
          case Dallerex.Data.OleDbType.BYTES:
            if ( m_bLong )
              return System.Data.SqlDbType.Image;
            if ( m_bFixed )
              return System.Data.SqlDbType.Binary;
            return System.Data.SqlDbType.VarBinary;
          case Dallerex.Data.OleDbType.CY:
            return System.Data.SqlDbType.Money;
          case Dallerex.Data.OleDbType.NUMERIC:
            return System.Data.SqlDbType.Decimal;
          case Dallerex.Data.OleDbType.DBTIMESTAMP:
            return System.Data.SqlDbType.DateTime;
          case Dallerex.Data.OleDbType.GUID:
            return System.Data.SqlDbType.UniqueIdentifier;
          case Dallerex.Data.OleDbType.I2:
            return System.Data.SqlDbType.SmallInt;
          case Dallerex.Data.OleDbType.I4:
            return System.Data.SqlDbType.Int;
          case Dallerex.Data.OleDbType.I8:
            return System.Data.SqlDbType.BigInt;
          case Dallerex.Data.OleDbType.R4:
            return System.Data.SqlDbType.Real;
          case Dallerex.Data.OleDbType.R8:
            return System.Data.SqlDbType.Float;
          case Dallerex.Data.OleDbType.UI1:
            return System.Data.SqlDbType.TinyInt;
          case Dallerex.Data.OleDbType.WSTR:
            if ( m_bLong )
              return System.Data.SqlDbType.NText;
            if ( m_bFixed )
              return System.Data.SqlDbType.NChar;
            return System.Data.SqlDbType.NVarChar;
          default:
            throw new System.InvalidOperationException( "Cannot convert to SqlDbType: " + m_type.ToString() );
        }
      }
      // Starts from a fixed, non-long, zero-argument state, so nothing from the previous type
      // carries over. Without the reset, switching an nvarchar column to Int would keep the
      // variable-length flag. Each case then changes only what differs. An unlisted SqlDbType
      // throws ArgumentOutOfRangeException after the flags are already reset, with m_type left as
      // it was.
      set
      {
        m_bLong = false;
        m_bFixed = true;
        m_nArgs = 0;
        switch ( value )
        {
          case System.Data.SqlDbType.BigInt:
            m_type = Dallerex.Data.OleDbType.I8;
            break;
          case System.Data.SqlDbType.Binary:
            m_type = Dallerex.Data.OleDbType.BYTES;
            m_nArgs = 1;
            break;
          case System.Data.SqlDbType.Bit:
            m_type = Dallerex.Data.OleDbType.BOOL;
            break;
          case System.Data.SqlDbType.DateTime:
            m_type = Dallerex.Data.OleDbType.DBTIMESTAMP;
            break;
          case System.Data.SqlDbType.Decimal:
            m_type = Dallerex.Data.OleDbType.NUMERIC;
            break;
          case System.Data.SqlDbType.Float:
            m_type = Dallerex.Data.OleDbType.R8;
            break;
          // Image leaves m_bFixed at its reset value of true; every getter tests the long flag
          // first, so that value does not change what they report.
          case System.Data.SqlDbType.Image:
            m_type = Dallerex.Data.OleDbType.BYTES;
            m_bLong = true;
            break;
          case System.Data.SqlDbType.Int:
            m_type = Dallerex.Data.OleDbType.I4;
            break;
          case System.Data.SqlDbType.Money:
            m_type = Dallerex.Data.OleDbType.CY;
            break;
          case System.Data.SqlDbType.NChar:
            m_type = Dallerex.Data.OleDbType.WSTR;
            m_nArgs = 1;
            break;
          case System.Data.SqlDbType.NText:
            m_type = Dallerex.Data.OleDbType.WSTR;
            m_bFixed = false;
            m_bLong = true;
            break;
          // After this case, SqlTypeName reads "nvarchar", DbType reads String and GetStdOleDbType
          // reads VarWChar.
          case System.Data.SqlDbType.NVarChar:
            m_type = Dallerex.Data.OleDbType.WSTR;
            m_bFixed = false;
            m_bLong = false;
            m_nArgs = 1;
            break;
          case System.Data.SqlDbType.Real:
            m_type = Dallerex.Data.OleDbType.R4;
            break;
          case System.Data.SqlDbType.SmallInt:
            m_type = Dallerex.Data.OleDbType.I2;
            break;
          case System.Data.SqlDbType.TinyInt:
            m_type = Dallerex.Data.OleDbType.UI1;
            break;
          case System.Data.SqlDbType.UniqueIdentifier:
            m_type = Dallerex.Data.OleDbType.GUID;
            break;
          case System.Data.SqlDbType.VarBinary:
            m_type = Dallerex.Data.OleDbType.BYTES;
            m_bFixed = false;
            m_nArgs = 1;
            break;
          default:
            throw new ArgumentOutOfRangeException( "Invalid SqlDbType value: " + value.ToString());
        }
      }
    }

    /// <summary>
    /// Getter: a long BYTES maps to Object and any other BYTES to Binary, ignoring the fixed flag.
    /// WSTR tests only the fixed flag, so an ntext column, long and not fixed, reads as String.
    /// </summary>
    public System.Data.DbType DbType
    {
      get
      {
        switch ( m_type )
        {
          case Dallerex.Data.OleDbType.BOOL:
            return System.Data.DbType.Boolean;
          case Dallerex.Data.OleDbType.BYTES:
            if ( m_bLong )
              return System.Data.DbType.Object;
            return System.Data.DbType.Binary;
          case Dallerex.Data.OleDbType.CY:
            return System.Data.DbType.Currency;
          case Dallerex.Data.OleDbType.NUMERIC:
            return System.Data.DbType.Decimal;
          case Dallerex.Data.OleDbType.DBTIMESTAMP:
            return System.Data.DbType.DateTime;
          case Dallerex.Data.OleDbType.GUID:
            return System.Data.DbType.Guid;
          case Dallerex.Data.OleDbType.I2:
            return System.Data.DbType.Int16;
          case Dallerex.Data.OleDbType.I4:
            return System.Data.DbType.Int32;
          case Dallerex.Data.OleDbType.I8:
            return System.Data.DbType.Int64;
          case Dallerex.Data.OleDbType.R4:
            return System.Data.DbType.Single;
          case Dallerex.Data.OleDbType.R8:
            return System.Data.DbType.Double;
          case Dallerex.Data.OleDbType.UI1:
            return System.Data.DbType.Byte;
          case Dallerex.Data.OleDbType.WSTR:
            if ( m_bFixed )
              return System.Data.DbType.StringFixedLength;
            return System.Data.DbType.String;
          default:
            throw new System.InvalidOperationException( "Cannot convert to DbType: " + m_type.ToString() );
        }
      }
      // Uses the same reset as the SqlDbType setter. Binary becomes variable-length BYTES with one
      // argument, so SqlTypeName then reads "varbinary". Decimal becomes NUMERIC with two
      // arguments, as the constructor gives. Unlisted values such as AnsiString or Date throw
      // ArgumentOutOfRangeException.
      set
      {
        m_bLong = false;
        m_bFixed = true;
        m_nArgs = 0;
        switch ( value )
        {
          case System.Data.DbType.Binary:
            m_type = Dallerex.Data.OleDbType.BYTES;
            m_bFixed = false;
            m_nArgs = 1;
            break;
          case System.Data.DbType.Boolean:
            m_type = Dallerex.Data.OleDbType.BOOL;
            break;
          case System.Data.DbType.Byte:
            m_type = Dallerex.Data.OleDbType.UI1;
            break;
          case System.Data.DbType.Currency:
            m_type = Dallerex.Data.OleDbType.CY;
            break;
          case System.Data.DbType.DateTime:
            m_type = Dallerex.Data.OleDbType.DBTIMESTAMP;
            break;
          case System.Data.DbType.Double:
            m_type = Dallerex.Data.OleDbType.R8;
            break;
          case System.Data.DbType.Decimal:
            m_type = Dallerex.Data.OleDbType.NUMERIC;
            m_nArgs = 2;
            break;
          case System.Data.DbType.Guid:
            m_type = Dallerex.Data.OleDbType.GUID;
            break;
          case System.Data.DbType.Int16:
            m_type = Dallerex.Data.OleDbType.I2;
            break;
          case System.Data.DbType.Int32:
            m_type = Dallerex.Data.OleDbType.I4;
            break;
          case System.Data.DbType.Int64:
            m_type = Dallerex.Data.OleDbType.I8;
            break;
          case System.Data.DbType.Single:
            m_type = Dallerex.Data.OleDbType.R4;
            break;
          case System.Data.DbType.String:
            m_type = Dallerex.Data.OleDbType.WSTR;
            m_bFixed = false;
            m_nArgs = 1;
            break;
          case System.Data.DbType.StringFixedLength:
            m_type = Dallerex.Data.OleDbType.WSTR;
            m_bFixed = true;
            m_nArgs = 1;
            break;
          default:
            throw new System.ArgumentOutOfRangeException( "Invalid DbType value: " + value.ToString() );
        }
      }
    }

    /// <summary>
    /// Getter: DATE and DBTIMESTAMP both read "datetime", and the setter turns "datetime" back into
    /// DBTIMESTAMP only. As elsewhere, long wins over fixed, so a long BYTES reads "image" and a
    /// long WSTR reads "ntext".
    /// </summary>
    public string SqlTypeName
    {
      get
      {
        switch ( m_type )
        {
          case Dallerex.Data.OleDbType.BOOL:
            return "bit";
          case Dallerex.Data.OleDbType.BYTES:
            if ( m_bLong )
              return "image";
            if ( m_bFixed )
              return "binary";
            return "varbinary";
          case Dallerex.Data.OleDbType.CY:
            return "money";
          case Dallerex.Data.OleDbType.DATE:
          case Dallerex.Data.OleDbType.DBTIMESTAMP:
            return "datetime";
          case Dallerex.Data.OleDbType.GUID:
            return "uniqueidentifier";
          case Dallerex.Data.OleDbType.I2:
            return "smallint";
          case Dallerex.Data.OleDbType.I4:
            return "int";
          case Dallerex.Data.OleDbType.I8:
            return "bigint";
          case Dallerex.Data.OleDbType.NUMERIC:
            return "numeric";
          case Dallerex.Data.OleDbType.R4:
            return "real";
          case Dallerex.Data.OleDbType.R8:
            return "float";
          case Dallerex.Data.OleDbType.UI1:
            return "tinyint";
          case Dallerex.Data.OleDbType.WSTR:
            if ( m_bLong )
              return "ntext";
            if ( m_bFixed )
              return "nchar";
            return "nvarchar";
          default:
            throw new System.InvalidOperationException( "Cannot convert to SQL type name: " + m_type.ToString() );
        }
      }
      // Matching ignores case, so "NVarChar" and "nvarchar" give the same result. Like the other
      // setters, this resets the long, fixed and argument state before the switch. A null value
      // throws NullReferenceException from ToLower.
      set
      {
        string strLower = value.ToLower();
        m_bLong = false;
        m_bFixed = true;
        m_nArgs = 0;
        switch ( strLower )
        {
          case "bigint":
            m_type = Dallerex.Data.OleDbType.I8;
            break;
          case "binary":
            m_type = Dallerex.Data.OleDbType.BYTES;
            m_nArgs = 1;
            break;
          case "bit":
            m_type = Dallerex.Data.OleDbType.BOOL;
            break;
          case "datetime":
            m_type = Dallerex.Data.OleDbType.DBTIMESTAMP;
            break;
          case "real":
            m_type = Dallerex.Data.OleDbType.R4;
            break;
          case "float":
            m_type = Dallerex.Data.OleDbType.R8;
            break;
          // Here image, and ntext below, also clear the fixed flag, so writing a name and reading
          // SqlTypeName back gives the same name.
          case "image":
            m_type = Dallerex.Data.OleDbType.BYTES;
            m_bLong = true;
            m_bFixed = false;
            break;
          case "int":
            m_type = Dallerex.Data.OleDbType.I4;
            break;
          case "tinyint":
            m_type = Dallerex.Data.OleDbType.UI1;
            break;
          case "money":
            m_type = Dallerex.Data.OleDbType.CY;
            break;
          case "nchar":
            m_type = Dallerex.Data.OleDbType.WSTR;
            m_nArgs = 1;
            break;
          case "ntext":
            m_type = Dallerex.Data.OleDbType.WSTR;
            m_bLong = true;
            m_bFixed = false;
            break;
          case "numeric":
            m_type = Dallerex.Data.OleDbType.NUMERIC;
            break;
          case "nvarchar":
            m_type = Dallerex.Data.OleDbType.WSTR;
            m_bFixed = false;
            m_nArgs = 1;
            break;
          case "smallint":
            m_type = Dallerex.Data.OleDbType.I2;
            break;
          case "varbinary":
            m_type = Dallerex.Data.OleDbType.BYTES;
            m_bFixed = false;
            m_nArgs = 1;
            break;
          case "uniqueidentifier":
            m_type = Dallerex.Data.OleDbType.GUID;
            break;
          default:
            throw new ArgumentOutOfRangeException( "Invalid SQL type name: " + value );
        }
      }
    }

    /// <summary>
    /// Returns only the enum member name, e.g. "WSTR", so nchar, nvarchar and ntext columns all
    /// print alike.
    /// </summary>
    public override string ToString()
    {
      return m_type.ToString();
    }
  } // class DbColumnType
}
