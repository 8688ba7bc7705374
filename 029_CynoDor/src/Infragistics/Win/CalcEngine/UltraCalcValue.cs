/*
 * Wraps a single calculation value, such as a primitive, string, DBNull, reference or error, and
 * tests, converts and compares it for the calc engine. Exceptions passed to the constructor become
 * error values, so failures travel as data. Queries and conversions on a held IUltraCalcReference
 * are forwarded to that reference's Value, recursively, so chains resolve to the final value. Most
 * numeric conversions treat empty strings and DBNull as zero, call RaiseException for a held error
 * and throw InvalidCastException for anything else. Equality and ordering both try same-type,
 * numeric and textual comparison, but in different orders.
 */
using System;
using System.Globalization;
using System.Text;
using System.ComponentModel.Design.Serialization;
using System.Windows.Forms;
using System.ComponentModel.Design;


using Infragistics.Win.CalcEngine;




using Infragistics.Shared;
using Infragistics.Shared.Serialization;






namespace Infragistics.Win.CalcEngine
{
	public class UltraCalcValue : IConvertible, IComparable
	{
		/// <summary>
		/// Holds the raw value, which may be an IUltraCalcReference that the members below
		/// dereference on demand; an Exception given to the constructor is stored as an error value
		/// instead.
		/// </summary>
		private object value;


		
		
		
		

		/// <summary>
		/// An Exception argument is routed through ExceptionHandler so the error becomes a value;
		/// anything else, including null, is stored as given.
		/// </summary>
		public UltraCalcValue(object value)
		{
			if ( value is Exception )
			{
				this.ExceptionHandler( (Exception) value );
			}
			else
			{
				this.value = value;
			}
		}

		public UltraCalcValue() : this( null )
		{
		}


		
		
		
		

		

		


		
		
		

		/// <summary>
		/// Uses the invariant culture, so a string such as "1.5" parses the same whatever the
		/// thread culture.
		/// </summary>
		public int ToInt()
		{
			return this.ToInt( CultureInfo.InvariantCulture );
		}

		
		
		
		

		/// <summary>
		/// Unlike ToInt32, this converts through double and floors: 2.7 gives 2, -2.3 gives -3, and
		/// the string "2.7" gives 2, where ToInt32 would fail to parse it. Empty strings and DBNull
		/// give 0, and references are followed to their value.
		/// </summary>
		public int ToInt( System.IFormatProvider provider )
		{
			if ( this.value is IConvertible )
			{
				if ( this.IsNull )
					return 0;
				else
					return Convert.ToInt32( Math.Floor( ((IConvertible) this.value).ToDouble(provider) ) );
			}
			else if ( this.value is IUltraCalcReference )
			{
				return ((IUltraCalcReference) this.value).Value.ToInt( provider );
			}
			else
				throw new System.InvalidCastException();
		}

		/// <summary>
		/// Maps an exception to an error code. DivideByZeroException must be tested before its base
		/// class ArithmeticException, or division by zero would be reported as Num instead of Div.
		/// An UltraCalcErrorException already carries an error value, and that Value is stored
		/// directly; unmatched exceptions fall back to Value.
		/// </summary>
		private void ExceptionHandler( Exception e )
		{
			if ( e is UltraCalcErrorException)
				this.value = ((UltraCalcErrorException) e).Value;
			else if ( e is System.DivideByZeroException )
				this.value = new UltraCalcErrorValue(UltraCalcErrorCode.Div, e.Message, e);
			else if ( e is System.ArithmeticException )
				this.value = new UltraCalcErrorValue(UltraCalcErrorCode.Num, e.Message, e);
			else if ( e is System.InvalidCastException )
				this.value = new UltraCalcErrorValue(UltraCalcErrorCode.Num, e.Message, e);
			else if ( e is System.FormatException )
				this.value = new UltraCalcErrorValue(UltraCalcErrorCode.Value, e.Message, e);
			else if ( e is UltraCalcValueException )
				this.value = new UltraCalcErrorValue(UltraCalcErrorCode.Value, e.Message, e);
			else if ( e is UltraCalcNumberException )
				this.value = new UltraCalcErrorValue(UltraCalcErrorCode.Num, e.Message, e);
			else
				this.value = new UltraCalcErrorValue(UltraCalcErrorCode.Value, e.Message, e);
		}

		/// <summary>
		/// A UCReference is unwrapped to its inner Reference, and a bare IUltraCalcReference is
		/// returned as is. For a held error, RaiseException is called and null is returned if it
		/// comes back; any other value yields a new UltraCalcReferenceError built from resource
		/// strings rather than an exception.
		/// </summary>
		public IUltraCalcReference ToReference()
		{
			if ( this.value is UCReference )
				return ((UCReference) this.value).Reference;
			else if ( this.value is IUltraCalcReference )
				return (IUltraCalcReference) this.value;
			else if ( this.value is UltraCalcErrorValue )
				((UltraCalcErrorValue) this.value).RaiseException();
			else
				return new UltraCalcReferenceError( SR.GetString( "Value_UCErrorCode_Reference" ), SR.GetString( "Error_InvalidReference" ) );
			
			return null;
		}

		/// <summary>
		/// Follows references to their final value and returns null when that value is not an
		/// error.
		/// </summary>
		public UltraCalcErrorValue ToErrorValue()
		{
			if ( this.value is IUltraCalcReference )
				return ((IUltraCalcReference) this.value).Value.ToErrorValue();
			else
				return this.value as UltraCalcErrorValue;
		}


		
		
		
		

		/// <summary>
		/// Invariant culture, so numbers format with '.' as the decimal separator regardless of the
		/// thread culture.
		/// </summary>
		public override string ToString()
		{
			return this.ToString(CultureInfo.InvariantCulture);
		}

		

		


		
		
		

		/// <summary>
		/// True only for a directly held reference; it does not look through it.
		/// </summary>
		public bool IsReference
		{
			get { return this.value is IUltraCalcReference; }
		}

		
		
		

		/// <summary>
		/// For a reference, reports whether the referenced value is an error, so a reference to an
		/// error counts as an error.
		/// </summary>
		public bool IsError
		{
			get
			{
				return	( this.value is IUltraCalcReference )
						? ((IUltraCalcReference) this.value).Value.IsError
						: this.value is UltraCalcErrorValue;
			}
		}

		
		
		
		

		/// <summary>
		/// Null, an empty string and DBNull all count as null; a whitespace string such as " " does
		/// not. References report their target's state.
		/// </summary>
		public bool IsNull
		{
			get
			{
				return	( this.value is IUltraCalcReference )
						? ((IUltraCalcReference) this.value).Value.IsNull
						: 	(	this.value == null ||
								(	( this.value is string ) && ((string) this.value).Length == 0 ) ||
								( this.value == System.DBNull.Value )
							);
			}
		}
		
		
		
		
		

		/// <summary>
		/// Narrower than IsNull: only DBNull counts, not null or an empty string.
		/// </summary>
		public bool IsDBNull
		{
			get
			{
				return	( this.value is IUltraCalcReference )
						? ((IUltraCalcReference) this.value).Value.IsDBNull
						: ( this.value == System.DBNull.Value );
			}
		}

		
		
		

		/// <summary>
		/// Decided by TypeCode, so only System.String values qualify; values that are not
		/// IConvertible report false.
		/// </summary>
		public bool IsString
		{
			get
			{
				if ( this.value is IUltraCalcReference )
					return ((IUltraCalcReference) this.value).Value.IsString;
				else if ( this.value is IConvertible )
					return TypeCode.String == ((IConvertible) this.value).GetTypeCode();
				else
					return false;
			}
		}

		
		
		
		

		/// <summary>
		/// Same TypeCode test for Boolean; ToBoolean uses it to choose its conversion path.
		/// </summary>
		public bool IsBoolean
		{
			get
			{
				if ( this.value is IUltraCalcReference )
					return ((IUltraCalcReference) this.value).Value.IsBoolean;
				else if ( this.value is IConvertible )
					return TypeCode.Boolean == ((IConvertible) this.value).GetTypeCode();
				else
					return false;
			}
		}

		
		
		
		

		/// <summary>
		/// Returns the stored object as is, so a reference is not resolved here.
		/// </summary>
		public object Value
		{
			get { return this.value; }
		}

		
		
		

		public static bool AreValuesEqual( UltraCalcValue x, UltraCalcValue y )
		{
			// null case
			if ( x == null )
				return null == y;
			else if ( y == null )
				return false;

			// if exact match of type and values match, then true
			if ( x.value is IComparable &&
				 y.value is IComparable && x.value.GetType() == y.value.GetType() )
			{
				return ((IComparable) x.value).CompareTo(y.value) == 0;
			}
				
			
			// if X & Y can be converted to double, then compare the values
			double xValue, yValue;
			// Null and empty values read as 0 here, so an empty string equals the number 0, and
			// "1,000" parses to 1000 and equals int 1000.
			if ( x.ToDouble( out xValue ) && y.ToDouble( out yValue ) )
				return xValue == yValue;
			
			// compare string representation
			return	string.Equals( x.ToString(), y.ToString() );
		}

		/// <summary>
		/// The cast throws InvalidCastException for an argument that is not an UltraCalcValue; a
		/// null argument makes this value sort after it.
		/// </summary>
		int IComparable.CompareTo(object value)
		{
			return this.CompareTo((UltraCalcValue)value);
		}

		
		
		
		

		public int CompareTo( UltraCalcValue value )
		{
			return CompareTo(this, value);
		}

		/// <summary>
		/// Recurses through reference chains to the innermost stored object.
		/// </summary>
		private object GetUnderlyingValue()
		{
			IUltraCalcReference reference = this.value as IUltraCalcReference;

			return reference != null ? reference.Value.GetUnderlyingValue() : this.value;
		}

		/// <summary>
		/// Orders numbers first, then same-type IComparable values, then strings. Example: "10" and
		/// "9" both parse as numbers, so "10" sorts after "9" rather than before it as text would.
		/// </summary>
		public static int CompareTo( UltraCalcValue x, UltraCalcValue y )
		{
			// Compares the two instances as references; two null arguments compare equal here.
			if (x == y)
				return 0;
				
			// A null instance sorts before any instance.
			if (x == null)
				return -1;

			if (y == null)
				return 1;

			double xValue, yValue;
			// Null and empty values read as 0, so they sort alongside zero when compared with
			// numbers.
			if ( x.ToDouble( out xValue ) && y.ToDouble( out yValue ) )
				return xValue < yValue ? -1 : xValue > yValue ? 1 : 0;
			
			// Resolving through references lets two referenced DateTimes, which fail the numeric
			// step, still compare as dates.
			object xUnderlyingValue = x.GetUnderlyingValue();
			object yUnderlyingValue = y.GetUnderlyingValue();

			if (xUnderlyingValue != null && yUnderlyingValue != null && xUnderlyingValue.GetType() == yUnderlyingValue.GetType())
			{
				IComparable comparer = xUnderlyingValue as IComparable;

				if (comparer != null)
					return comparer.CompareTo(yUnderlyingValue);
			}

			// Compare strings
			string xString = x.ToString();
			string yString = y.ToString();

			// As a last resort, compares the invariant string forms with culture-sensitive
			// string.Compare, for example a bool against a DateTime.
			return string.Compare(xString, yString);
		}
		
		
		
		

		/// <summary>
		/// Uses AreValuesEqual, which can disagree with CompareTo returning 0: "1.0" and "1" are
		/// unequal here but compare as 0, because CompareTo tries numbers first.
		/// </summary>
		public bool IsSameValue(UltraCalcValue value)
		{
			return AreValuesEqual( this, value );
		}

		

		/// <summary>
		/// Explicit IConvertible members follow the same pattern as the public conversions: empty
		/// string and DBNull give 0, references are followed, held errors go through
		/// RaiseException, and other values throw InvalidCastException.
		/// </summary>
		ulong IConvertible.ToUInt64(IFormatProvider provider)
		{
			if ( this.value is IConvertible )
			{
				return	( this.IsNull )
						? (ulong) 0
						: ((IConvertible) this.value).ToUInt64(provider);
			}
			else if ( this.value is IUltraCalcReference )
				return ((IConvertible) ((IUltraCalcReference) this.value).Value).ToUInt64( provider );
			else if ( this.value is UltraCalcErrorValue )
				((UltraCalcErrorValue)this.value).RaiseException();
			else
				throw new System.InvalidCastException();
			
			return 0;
		}

		
		
		
		

		/// <summary>
		/// No IsNull check here, so an empty string or DBNull reaches the underlying conversion
		/// instead of giving 0.
		/// </summary>
		sbyte IConvertible.ToSByte(IFormatProvider provider)
		{
			if ( this.value is IConvertible )
				return ((IConvertible) this.value).ToSByte(provider);
			else if ( this.value is IUltraCalcReference )
				return ((IConvertible) ((IUltraCalcReference) this.value).Value).ToSByte(provider);
			else if ( this.value is UltraCalcErrorValue )
				((UltraCalcErrorValue)this.value).RaiseException();
			else
				throw new System.InvalidCastException();
				
			return 0;
		}

		
		
		
		

		public double ToDouble()
		{
			return this.ToDouble(CultureInfo.InvariantCulture);
		}

		
		
		
		

		public double ToDouble(System.IFormatProvider provider)
		{
			if ( this.value is IConvertible )
			{
				return	( this.IsNull )
						? 0.0
						: ((IConvertible) this.value).ToDouble(provider);
			}
			else if ( this.value is IUltraCalcReference )
				return ((IConvertible) ((IUltraCalcReference) this.value).Value).ToDouble( provider );
			else if ( this.value is UltraCalcErrorValue )
				((UltraCalcErrorValue)this.value).RaiseException();
			else
				throw new System.InvalidCastException();
			
			return 0.0;
		}

		
		
		
		

		/// <summary>
		/// Non-throwing variant used by the comparison methods. Null-like values succeed as 0.
		/// Strings parse with the invariant culture, allowing exponents and thousands separators:
		/// "1,234.5" gives 1234.5, "1e3" gives 1000, and "abc" gives false.
		/// </summary>
		public bool ToDouble(out double result)
		{
			if ( this.IsNull )
			{
				result = 0.0;
				return true;
			}
			else if ( this.value is string )
				return double.TryParse( (string) this.value, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out result );

			bool success;

			try
			{
				if ( this.value is IConvertible )
				{
					result = ((IConvertible) this.value).ToDouble(CultureInfo.InvariantCulture);
					success = true;
				}
				else if ( this.value is IUltraCalcReference )
				{
					// Recurses into the referenced value with the same rules.
					success = ((IUltraCalcReference) this.value).Value.ToDouble(out result);
				}
				else
				{
					// Values that are neither convertible nor references cannot be read as
					// numbers.
					result = 0.0;
					success = false;
				}
			}
			catch (Exception)
			{
				result = 0.0;
				success = false;
			}

			return success;
		}

		
		
		
		

		public DateTime ToDateTime()
		{
			return this.ToDateTime(CultureInfo.InvariantCulture);
		}

		
		
		
		

		/// <summary>
		/// A long is treated as a tick count, matching ToInt64 for DateTime, so a date survives a
		/// round trip. This check must come before the IConvertible branch, because Int64 has no
		/// DateTime conversion. Ticks outside DateTime's range become InvalidCastException, and
		/// with no IsNull check an empty string is passed to the underlying conversion.
		/// </summary>
		public DateTime ToDateTime(System.IFormatProvider provider)
		{
			if ( this.value is long )
			{
				try
				{
					return	new DateTime( (long)(this.value) );
				}
				catch ( ArgumentOutOfRangeException )
				{
					throw new System.InvalidCastException();
				}
			}
			else if ( this.value is IConvertible )
				return ((IConvertible) this.value).ToDateTime(provider);
			else if ( this.value is IUltraCalcReference )
				return ((IConvertible) ((IUltraCalcReference) this.value).Value).ToDateTime( provider );
			else if ( this.value is UltraCalcErrorValue )
				((UltraCalcErrorValue)this.value).RaiseException();
			else
				throw new System.InvalidCastException();
			
			return DateTime.Now;
		}

		
		
		
		

		public float ToSingle()
		{
			return this.ToSingle(CultureInfo.InvariantCulture);
		}

		
		
		
		

		public float ToSingle(System.IFormatProvider provider)
		{
			if ( this.value is IConvertible )
			{
				return	( this.IsNull )
						? 0
						: ((IConvertible) this.value).ToSingle(provider);
			}
			else if ( this.value is IUltraCalcReference )
				return ((IConvertible) ((IUltraCalcReference) this.value).Value).ToSingle( provider );
			else if ( this.value is UltraCalcErrorValue )
				((UltraCalcErrorValue)this.value).RaiseException();
			else
				throw new System.InvalidCastException();
			
			return 0;
		}

		
		
		
		

		public bool ToBoolean()
		{
			return this.ToBoolean(CultureInfo.InvariantCulture);
		}

		
		
		
		

		/// <summary>
		/// Numbers are true when nonzero: 0.5 gives true and 0 gives false. Strings and booleans
		/// use IConvertible.ToBoolean, so "True" and "false" parse but "1" throws FormatException.
		/// Empty string and DBNull give false.
		/// </summary>
		public bool ToBoolean(System.IFormatProvider provider)
		{
			if ( this.value is IConvertible )
			{
				if ( this.IsNull )
					return false;
				else if ( !this.IsString && !this.IsError && !this.IsBoolean )
				{
					// Converting through double lets every numeric type, including decimal, share
					// one zero test.
					double db = ((IConvertible) this.value).ToDouble(provider);
				
					if ( db == 0.0 )
						return false;
					else
						return true;
				}
				else
					return ((IConvertible) this.value).ToBoolean(provider);
			}
			else if ( this.value is IUltraCalcReference )
				return ((IConvertible) ((IUltraCalcReference) this.value).Value).ToBoolean( provider );
			else if ( this.value is UltraCalcErrorValue )
				((UltraCalcErrorValue)this.value).RaiseException();
			else
				throw new System.InvalidCastException();
			
			return false;
		}

		
		
		
		

		public int ToInt32()
		{
			return this.ToInt32(CultureInfo.InvariantCulture);
		}

		
		
		
		

		/// <summary>
		/// Unlike ToInt, this rounds through IConvertible.ToInt32: the double 2.5 gives 2 and 2.7
		/// gives 3, and the string "2.7" throws FormatException.
		/// </summary>
		public int ToInt32(System.IFormatProvider provider)
		{
			if ( this.value is IConvertible )
			{
				return	( this.IsNull )
						? 0
						: ((IConvertible) this.value).ToInt32(provider);
			}
			else if ( this.value is IUltraCalcReference )
				return ((IConvertible) ((IUltraCalcReference) this.value).Value).ToInt32( provider );
			else if ( this.value is UltraCalcErrorValue )
				((UltraCalcErrorValue)this.value).RaiseException();
			else
				throw new System.InvalidCastException();
			
			return 0;
		}

		

		ushort IConvertible.ToUInt16(IFormatProvider provider)
		{
			if ( this.value is IConvertible )
			{
				return	( this.IsNull )
						? (ushort) 0
						: ((IConvertible) this.value).ToUInt16(provider);
			}
			else if ( this.value is IUltraCalcReference )
				return ((IConvertible) ((IUltraCalcReference) this.value).Value).ToUInt16( provider );
			else if ( this.value is UltraCalcErrorValue )
				((UltraCalcErrorValue)this.value).RaiseException();
			else
				throw new System.InvalidCastException();

			return 0;
		}

		
		
		
		

		public short ToInt16()
		{
			return this.ToInt16(CultureInfo.InvariantCulture);
		}

		
		
		
		

		/// <summary>
		/// Values outside Int16's range, such as the int 40000, throw OverflowException from the
		/// underlying conversion.
		/// </summary>
		public short ToInt16(System.IFormatProvider provider)
		{
			if ( this.value is IConvertible )
			{
				return	( this.IsNull )
						? (short) 0
						: ((IConvertible) this.value).ToInt16(provider);
			}
			else if ( this.value is IUltraCalcReference )
				return ((IConvertible) ((IUltraCalcReference) this.value).Value).ToInt16( provider );
			else if ( this.value is UltraCalcErrorValue )
				((UltraCalcErrorValue)this.value).RaiseException();
			else
				throw new System.InvalidCastException();
			
			return 0;
		}

		
		
		
		

		/// <summary>
		/// Never raises a held error: errors format through their own ToString, and a null value
		/// gives an empty string. References use their target's text.
		/// </summary>
		public string ToString(System.IFormatProvider provider)
		{
			if ( this.value is IConvertible )
			{
				return ((IConvertible) this.value).ToString(provider);
			}
			else if ( this.value is IUltraCalcReference )
				return ((IConvertible) ((IUltraCalcReference) this.value).Value).ToString( provider );
			else if ( this.value is UltraCalcErrorValue )
				return ((UltraCalcErrorValue)this.value).ToString();
			else if ( this.value is UltraCalcErrorException )
				return ((UltraCalcErrorException)this.value).ToString();
			else if ( this.value == null )
				return "";
			else
				return this.value.ToString();
			
		}

		
		
		

		public byte ToByte()
		{
			return this.ToByte(CultureInfo.InvariantCulture);
		}

		
		
		
		

		/// <summary>
		/// No IsNull check, so an empty string reaches Byte parsing rather than giving 0.
		/// </summary>
		public byte ToByte(System.IFormatProvider provider)
		{
			if ( this.value is IConvertible )
				return ((IConvertible) this.value).ToByte(provider);
			else if ( this.value is IUltraCalcReference )
				return ((IConvertible) ((IUltraCalcReference) this.value).Value).ToByte( provider );
			else if ( this.value is UltraCalcErrorValue )
				((UltraCalcErrorValue)this.value).RaiseException();
			else
				throw new System.InvalidCastException();
			
			return 0;
		}

		
		
		

		public char ToChar()
		{
			return this.ToChar(CultureInfo.InvariantCulture);
		}

		
		
		
		

		/// <summary>
		/// No IsNull handling; a one-character string converts to that character.
		/// </summary>
		public char ToChar(System.IFormatProvider provider)
		{
			if ( this.value is IConvertible )
				return ((IConvertible) this.value).ToChar(provider);
			else if ( this.value is IUltraCalcReference )
				return ((IConvertible) ((IUltraCalcReference) this.value).Value).ToChar( provider );
			else if ( this.value is UltraCalcErrorValue )
				((UltraCalcErrorValue)this.value).RaiseException();
			else
				throw new System.InvalidCastException();
			
			return '\0';
		}

		
		
		

		public long ToInt64()
		{
			return this.ToInt64(CultureInfo.InvariantCulture);
		}

		
		
		
		

		/// <summary>
		/// DateTime is checked first because its IConvertible.ToInt64 throws; returning Ticks
		/// mirrors the long branch of ToDateTime.
		/// </summary>
		public long ToInt64(System.IFormatProvider provider)
		{
			if ( this.value is DateTime )
			{
				DateTime valueAsDateTime = (DateTime)this.value;
				return valueAsDateTime.Ticks;
			}
			else if ( this.value is IConvertible )
			{
				return	( this.IsNull )
						? (long) 0
						: ((IConvertible) this.value).ToInt64(provider);
			}
			else if ( this.value is IUltraCalcReference )
				return ((IConvertible) ((IUltraCalcReference) this.value).Value).ToInt64( provider );
			else if ( this.value is UltraCalcErrorValue )
				((UltraCalcErrorValue)this.value).RaiseException();
			else
				throw new System.InvalidCastException();
			
			return 0;
		}

		
		
		

		/// <summary>
		/// Does not follow references: a held reference that is not IConvertible reports
		/// TypeCode.Empty, as null does, whereas IsString and IsBoolean look through references.
		/// </summary>
		public System.TypeCode GetTypeCode()
		{
			return	this.value == null || !(this.value is IConvertible)
					? TypeCode.Empty
					: ((IConvertible) this.value).GetTypeCode();
		}

		
		
		

		public decimal ToDecimal()
		{
			return this.ToDecimal(CultureInfo.InvariantCulture);
		}

		
		
		
		

		/// <summary>
		/// Empty string and DBNull give 0m, and references are followed.
		/// </summary>
		public decimal ToDecimal(System.IFormatProvider provider)
		{
			if ( this.value is IConvertible )
			{
				return	( this.IsNull )
						? 0
						: ((IConvertible) this.value).ToDecimal(provider);
			}
			else if ( this.value is IUltraCalcReference )
				return ((IConvertible) ((IUltraCalcReference) this.value).Value).ToDecimal( provider );
			else if ( this.value is UltraCalcErrorValue )
				((UltraCalcErrorValue)this.value).RaiseException();
			else
				throw new System.InvalidCastException();
			
			return 0;
		}

		
		
		
		

		/// <summary>
		/// No IsNull check; the target type and provider are passed straight to the underlying
		/// conversion.
		/// </summary>
		public object ToType(System.Type conversionType, System.IFormatProvider provider)
		{
			if ( this.value is IConvertible )
				return ((IConvertible) this.value).ToType(conversionType, provider);
			else if ( this.value is IUltraCalcReference )
				return ((IConvertible) ((IUltraCalcReference) this.value).Value).ToType( conversionType, provider );
			else if ( this.value is UltraCalcErrorValue )
				((UltraCalcErrorValue)this.value).RaiseException();
			else
				throw new System.InvalidCastException();
			
			return null;
		}

		

		/// <summary>
		/// Negative numbers throw OverflowException from the underlying conversion; empty string
		/// and DBNull give 0.
		/// </summary>
		uint IConvertible.ToUInt32(IFormatProvider provider)
		{
			if ( this.value is IConvertible )
			{
				return	( this.IsNull )
						? 0
						: ((IConvertible) this.value).ToUInt32(provider);
			}
			else if ( this.value is IUltraCalcReference )
				return ((IConvertible) ((IUltraCalcReference) this.value).Value).ToUInt32( provider );
			else if ( this.value is UltraCalcErrorValue )
				((UltraCalcErrorValue)this.value).RaiseException();
			else
				throw new System.InvalidCastException();
			
			return 0;
		}
	}


}
