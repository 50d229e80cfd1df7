using System;
using System.Collections.Generic;
using System.Reflection;
using System.ComponentModel;
using Evdavik.Documents;
using Evdavik.Formatting;

namespace Evdavik.Validation
{
	/// <summary>
	/// Binding mit Validierung und Definierten Datenkonverter
	/// </summary>
	/// <typeparam name="TypeToValidate">Datentyp der Bindungseigenschaft</typeparam>
	public class ValidationBinding<TypeToValidate> : System.Windows.Forms.Binding
	{
		/// <summary>
		/// Created on the first AddValidator call; stays null when no validator is added, and
		/// validation is then skipped.
		/// </summary>
		private List<IValueValidator<TypeToValidate>> m_validators;
		private IErrorProvider m_errorProvider;
		private FormatHandler m_formatMethod;
		/// <summary>
		/// Erzeuge ein Binding
		/// </summary>
		/// <param name="propertyName"></param>
		/// <param name="dataSource"></param>
		/// <param name="dataMember"></param>
		/// <param name="updateMode"></param>
		/// <param name="nullValue"></param>
		public ValidationBinding(string propertyName, object dataSource, string dataMember, System.Windows.Forms.DataSourceUpdateMode updateMode, object nullValue)
			: base(propertyName, dataSource, dataMember, (true), updateMode, nullValue)
		{
		}
		/// <summary>
		/// Erzeuge ein Binding
		/// </summary>
		/// <param name="propertyName"></param>
		/// <param name="dataSource"></param>
		/// <param name="dataMember"></param>
		/// <param name="updateMode"></param>
		/// <param name="nullValue"></param>
		/// <param name="formatString"></param>
		public ValidationBinding(string propertyName, object dataSource, string dataMember, System.Windows.Forms.DataSourceUpdateMode updateMode, object nullValue, string formatString)
			: base(propertyName, dataSource, dataMember, (true), updateMode, nullValue, formatString)
		{
		}
		/// <summary>
		/// Erzeuge ein Binding
		/// </summary>
		/// <param name="propertyName"></param>
		/// <param name="dataSource"></param>
		/// <param name="dataMember"></param>
		/// <param name="updateMode"></param>
		/// <param name="nullValue"></param>
		/// <param name="formatString"></param>
		/// <param name="formatInfo"></param>
		public ValidationBinding(string propertyName, object dataSource, string dataMember, System.Windows.Forms.DataSourceUpdateMode updateMode, object nullValue, string formatString, System.IFormatProvider formatInfo)
			: base(propertyName, dataSource, dataMember, (true), updateMode, nullValue, formatString, formatInfo)
		{

		}
		/// <summary>
		/// Erzeuge ein Binding
		/// </summary>
		/// <param name="propertyName"></param>
		/// <param name="dataSource"></param>
		/// <param name="dataMember"></param>
		public ValidationBinding(string propertyName, object dataSource, string dataMember)
			: base(propertyName, dataSource, dataMember, (true))
		{
		}
		/// <summary>
		/// Füge eine neue Validierung hinzu
		/// </summary>
		/// <param name="validator"></param>
		public void AddValidator(IValueValidator<TypeToValidate> validator)
		{
			if (m_validators == null)
				m_validators = new List<IValueValidator<TypeToValidate>>();
			m_validators.Add(validator);
		}

		/// <summary>
		/// Füge eine neue Validierung hinzu
		/// </summary>
		/// <param name="validator"></param>
		public void AddValidator(IValueValidator validator)
		{
			if(validator is IValueValidator<TypeToValidate> r)
			{
				AddValidator(r);
			}
			else
			{
				// Non-generic validators are wrapped so all validators share one list; the wrapper
				// passes the typed value on as object.
				AddValidator(new MyValidator(validator));
			}
		}

		/// <summary>
		/// Setze den Fehleranzeiger
		/// </summary>
		/// <param name="provider"></param>
		public void SetErrorProvider(IErrorProvider provider)
		{
			m_errorProvider = provider;
		}

		private class MyValidator: IValueValidator<TypeToValidate>
		{
			private readonly IValueValidator m_inner;
			public MyValidator(IValueValidator validator)
			{
				// A null validator is rejected here, while a null typed validator passed to the
				// generic overload is stored as is.
				this.m_inner = validator ?? throw new ArgumentNullException(nameof(validator));
			}

			public ValidationFail Validate(TypeToValidate source)
			{
				return m_inner.Validate(source);
			}
		}

		protected override void OnParse(System.Windows.Forms.ConvertEventArgs cevent)
		{
			base.OnParse(cevent);
			// Conversion is needed only when the parsed value is not already of the target type; a
			// null value gives a null type, which IsAssignableFrom reports as false.
			if (!cevent.DesiredType.IsAssignableFrom(cevent.Value?.GetType()))
			{
				// Empty input and null both map to DataSourceNullValue instead of being parsed.
				if (cevent.Value == null || String.Empty.Equals(cevent.Value))
				{
					cevent.Value = this.DataSourceNullValue;
				}
				else
				{
					// The custom converter handles only string input; anything else goes to the
					// type's TypeConverter with the current culture.
					if(Converter != null && cevent.Value is string value)
					{
						cevent.Value = Converter.Parse(value);
					}
					else
					{
						TypeConverter c = TypeDescriptor.GetConverter(typeof(TypeToValidate));
						if (c.CanConvertFrom(cevent.Value?.GetType()))
						{
							cevent.Value = c.ConvertFrom(null, System.Globalization.CultureInfo.CurrentCulture, cevent.Value);
						}
						else
						{
							// A FormatException from OnParse makes the binding reject the input
							// and keep the old source value.
							throw new System.FormatException();
						}
					}
				}
            }
			
				// Clears earlier messages at the control before the validators run, so only errors
				// from this parse remain shown.
				m_errorProvider?.Clear(this.Control);


				if (m_validators != null)
				{
				// The cast throws when the value is null and TypeToValidate is a non-nullable
				// value type, such as DataSourceNullValue being null.
				var source = ((TypeToValidate)cevent.Value);
				bool fails = false;
				foreach (var v in m_validators)
				{
					var result = v.Validate(source);
					if (result.State != ValidationState.OK)
					{
						// Every non-OK result is shown, but only Critical states reject the
						// input; a milder result is displayed while the value is still accepted.
						if (result.State == ValidationState.Critical) fails = true;
						m_errorProvider?.ShowAtControl(this.Control, result);
					}
				}
				if (fails) throw new FormatException();
			}
		}

		protected override void OnFormat(System.Windows.Forms.ConvertEventArgs cevent)
		{
			if(Converter!=null)
			{
				// The custom formatting applies only when the value has the bound type; otherwise,
				// such as for null, base formatting with the format string is used.
				if (cevent.Value is TypeToValidate source)
				{
					if (m_formatMethod != null)
					{
						cevent.Value = m_formatMethod(source, NumberFormatFlag.Format);
						return;
					}
					else
					{
						cevent.Value = Converter.Format(source);
						return;
					}
				}
			}

			base.OnFormat(cevent);
		}

		private IConvertibleType<TypeToValidate> converter;
		/// <summary>
		/// Den Kovertierer setzen und verfügbar machen
		/// </summary>
		public IConvertibleType<TypeToValidate> Converter
		{
			get { return converter; }
			// Setting the converter resets the cached number formatter, which is rebuilt only for
			// value types whose converter also implements INumberFormat<T>.
			set
			{
				converter = value;
				m_formatMethod = null;
				if(converter!=null && typeof(TypeToValidate).IsValueType)
				{
					Type nft = typeof(INumberFormat<>).MakeGenericType(typeof(TypeToValidate));
					if (nft.IsAssignableFrom(value.GetType()))
					{
						var mi = nft.GetMethod("Format", new Type[] { typeof(TypeToValidate), typeof(NumberFormatFlag) })?? throw new InvalidOperationException("method Format not found");
						// Binds the interface's Format(T, NumberFormatFlag) to this converter
						// once, so OnFormat calls it without reflection.
						m_formatMethod = (FormatHandler)mi.CreateDelegate(typeof(FormatHandler), value);

					}
				}
			}
		}

		protected delegate string FormatHandler(TypeToValidate value, NumberFormatFlag nff);
		
	}
}
