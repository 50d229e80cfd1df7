/*
 * Wraps another IReadonlyTemplate and forwards every member to it unchanged, with one exception.
 * The two string-keyed SafeAccessorOf overloads first pass the key through
 * AccessorAttributes.Synonym(inner, key), then look up the result. The IDType-keyed overloads, the
 * writable accessors and the plain AccessorOf overloads use the key as given.
 */
using System;
using System.Collections.Generic;
using Evdavik.Collections;
using Evdavik.Properties;
namespace Evdavik.Compiler
{
	public class SynonymReadonlyTemplate:IReadonlyTemplate
	{
		readonly IReadonlyTemplate inner;
		public SynonymReadonlyTemplate(IReadonlyTemplate inner)
		{
			this.inner=inner;
		}

		public string Name
		{
			get { return inner.Name; }
		}

		public Type ProviderType
		{
			get { return inner.ProviderType; }
		}

		/// <summary>
		/// Exposes the wrapped template so callers can reach it past the synonym mapping.
		/// </summary>
		public IReadonlyTemplate Inner
		{
			get { return inner; }
		}

		public IReadonlyTemplate SourceTemplate
		{
			get { return inner.SourceTemplate; }
		}

		public IPropertyAccessor AccessorOf(string key)
		{
			return inner.AccessorOf(key);
		}

		public IPropertyAccessor<T> AccessorOf<T>(string key)
		{
			return inner.AccessorOf<T>(key);
		}

		public IPropertyAccessor AccessorOf(IDType<Prop> key)
		{
			return inner.AccessorOf(key);
		}

		public IPropertyAccessor<T> AccessorOf<T>(IDType<Prop> key)
		{
			return inner.AccessorOf<T>(key);
		}

		public IReadonlyAttributed<Prop> GetAttributes(string key)
		{
			return inner.GetAttributes(key);
		}

		public IReadonlyAttributed<Prop> GetAttributes(IDType<Prop> key)
		{
			return inner.GetAttributes(key);
		}

		public PropertyValueTemplate GetSafeTemplate(string key)
		{
			return inner.GetSafeTemplate(key);
		}

		public PropertyValueTemplate GetSafeTemplate(IDType<Prop> key)
		{
			return inner.GetSafeTemplate(key);
		}

		public PropertyValueTemplate GetTemplate(string key)
		{
			return inner.GetTemplate(key);
		}

		public PropertyValueTemplate GetTemplate(IDType<Prop> key)
		{
			return inner.GetTemplate(key);
		}

		public IEnumerable<PropertyValueTemplate> GetTemplates()
		{
			return inner.GetTemplates();
		}

		public bool HasTemplate(string key)
		{
			return inner.HasTemplate(key);
		}

		public bool HasTemplate(IDType<Prop> key)
		{
			return inner.HasTemplate(key);
		}

        /// <summary>
        /// The key is mapped with the wrapped template as context, and the mapped name is what the
        /// inner lookup sees.
        /// </summary>
        public IPropertyAccessor SafeAccessorOf(string key)
        {
            return inner.SafeAccessorOf(AccessorAttributes.Synonym(inner,key));
        }

        public IPropertyAccessor<T> SafeAccessorOf<T>(string key)
        {
            return inner.SafeAccessorOf<T>(AccessorAttributes.Synonym(inner, key));
        }

        /// <summary>
        /// IDType keys are not mapped; they go straight to the inner template.
        /// </summary>
        public IPropertyAccessor SafeAccessorOf(IDType<Prop> key)
        {
            return inner.SafeAccessorOf(key);
        }

        public IPropertyAccessor<T> SafeAccessorOf<T>(IDType<Prop> key)
        {
            return inner.SafeAccessorOf<T>(key);
        }

        /// <summary>
        /// Writable accessors skip the synonym mapping, so a synonym name here is looked up
        /// literally.
        /// </summary>
        public IPropertyAccessor SafeWriteableAccessorOf(string key)
        {
            return inner.SafeWriteableAccessorOf(key);
        }

        public IPropertyAccessor<T> SafeWriteableAccessorOf<T>(string key)
        {
            return inner.SafeWriteableAccessorOf<T>(key);
        }

        public IPropertyAccessor SafeWriteableAccessorOf(IDType<Prop> key)
        {
            return inner.SafeWriteableAccessorOf(key);
        }

        public IPropertyAccessor<T> SafeWriteableAccessorOf<T>(IDType<Prop> key)
        {
            return inner.SafeWriteableAccessorOf<T>(key);
        }


    }
}
