/*
 * Extends DbColumnType with a static check that a user-written type name is one SQL Server CE
 * accepts. IsValidSqlTypeName first normalises the text. It then accepts plain type names by exact
 * match, and accepts sized types only when their parenthesised arguments are in range.
 */
using System;
using System.Text;
using Dallerex.Data;

namespace Dallerex.DesktopSqlCe
{
	/// <summary>
	/// Like a regular ColumnType but knows about valid SQL Server CE type names.
	/// </summary>
	public class SqlCeColumnType : DbColumnType
	{
		public SqlCeColumnType() : base()
		{
		}

		public SqlCeColumnType( Dallerex.Data.OleDbType oleDbType, bool bFixed, bool bLong )
			: base( oleDbType, bFixed, bLong )
		{
		}

		public static bool				IsValidSqlTypeName( string strTypeName )
		{
			// ToLower uses the current culture, and it throws NullReferenceException when the name
			// is null.
			string				normalized = strTypeName.ToLower();
			StringBuilder		zap = new StringBuilder();
			int					ii;
			string				validChars = "abcdefghijklmnopqrstuvwxyz0123456789,()";

			//
			// Remove spaces & other oddities
			//
			for ( ii = 0; ii < normalized.Length; ii++ )
			{
				if ( normalized[ ii ] != ' ' )
				{
					char	c = normalized[ ii ];

					// Characters outside the allowed set are dropped rather than rejected, so "
					// NVarChar ( 50 ) " becomes "nvarchar(50)" before any matching.
					if ( validChars.IndexOf( c ) != -1 )
					{
						zap.Append( c );
					}
				}
			}
			normalized = zap.ToString();

			// Plain names must match exactly after normalising, so "int(4)" or "float(53)" falls
			// through, matches no prefix below and returns false.
			switch ( normalized )
			{
				case "bigint":
				case "bit":
				case "datetime":
				case "real":
				case "float":
				case "image":
				case "int":
				case "tinyint":
				case "money":
				case "ntext":
				case "smallint":
				case "uniqueidentifier":
					return true;
			}

			if ( normalized.StartsWith( "nchar" )
				|| normalized.StartsWith( "nvarchar" )
				|| normalized.StartsWith( "binary" )
				|| normalized.StartsWith( "varbinary" ) )
			{
				int		nOpen;
				int		nClose;
				string	strBetween;
				int		sizeArg;

				// Only the first "(" and the first ")" are used. For "nvarchar(50)" the text
				// between indexes 8 and 11 is "50". Sizes outside 1 to 4000, and words such as
				// "max", fail.
				nOpen = normalized.IndexOf( "(" );
				nClose = normalized.IndexOf( ")" );
				if ( nOpen == -1 || nClose == -1 )
				{
					return false;
				}
				if ( nOpen > nClose )
				{
					return false;
				}
				strBetween = normalized.Substring( nOpen + 1, nClose - nOpen - 1 );
				if ( Int32.TryParse( strBetween, out sizeArg ) )
				{
					if ( sizeArg <= 4000 && sizeArg > 0 )
					{
						return true;
					}
				}
			}
			else if ( normalized.StartsWith( "numeric" ) )
			{
				//
				// Special case for numeric
				//
				int		nOpen;
				int		nClose;
				int		nComma;
				string	betweenComma;
				string	betweenClose;
				int		precArg;
				int		scaleArg;

				// Requires "(" before "," before ")", precision 1 to 38 and scale 0 to precision;
				// for example "numeric(18,2)" and "numeric(5,0)" pass and "numeric(5,6)" fails.
				nOpen = normalized.IndexOf( "(" );
				nClose = normalized.IndexOf( ")" );
				nComma = normalized.IndexOf( "," );
				if ( nOpen == -1 || nClose == -1 || nComma == -1 )
				{
					return false;
				}
				if ( nOpen >= nComma )
				{
					return false;
				}
				if ( nComma >= nClose )
				{
					return false;
				}
				// For "numeric(18,2)", nOpen is 7, nComma is 10 and nClose is 12, which gives "18"
				// as precision and "2" as scale.
				betweenComma = normalized.Substring( nOpen + 1, nComma - nOpen - 1 );
				betweenClose = normalized.Substring( nComma + 1, nClose - nComma - 1);
				if ( Int32.TryParse( betweenComma, out precArg ) )
				{
					if ( precArg <= 38 && precArg > 0 )
					{
						if ( Int32.TryParse( betweenClose, out scaleArg ) )
						{
							if ( scaleArg >= 0 && scaleArg <= precArg )
							{
								return true;
							}
						}
					}
				}
			}

			return false;
		}
	}
}
