/*
 * Typed member key that ties a member name to its value type T and converts to and from the
 * untyped IDType<DocMbr> and string forms. It also builds wrappers that read the member's value
 * from a document and default specifications for it.
 */
using System;
using Evdavik.Algebra.Collections;
using System.Diagnostics;

namespace Evdavik.BaseData
{
    [DebuggerDisplay("DocMbr {ID}")]
    public class DocMbr<T> : Key<DocMbr,T>
    {
        public DocMbr(string name) : base(name) { }
        public DocMbr(IDType<DocMbr> name) : base(name) { }

        /// <summary>
        /// Lets a string literal be used wherever a DocMbr&lt;T&gt; is expected.
        /// </summary>
        public static implicit operator DocMbr<T>(string name)
        {
            return new DocMbr<T>(name);
        }
        public static implicit operator IDType<DocMbr>(DocMbr<T> dm)
        {
            return dm.ID;
        }
        /// <summary>
        /// Allowed only when T is assignable to R: DocMbr&lt;string&gt;.Cast&lt;object&gt;()
        /// succeeds with the same ID, while DocMbr&lt;object&gt;.Cast&lt;string&gt;() throws
        /// InvalidCastException.
        /// </summary>
        public DocMbr<R> Cast<R>() where R : class
        {
            if (!typeof(R).IsAssignableFrom(typeof(T)))
                throw new InvalidCastException();
            return new DocMbr<R>(this.ID);
        }
        public static explicit operator string(DocMbr<T> dm)
        {
            return (dm.ID).Name;
        }
        /// <summary>
        /// SafeWrap throws at once if the document lacks the member; WrapIfPresent below returns
        /// null instead.
        /// </summary>
        public SafeWrap<T> Wrap(IDoc doc)
        {
            return new SafeWrap<T>(doc, this);
        }
        public FastWrap<T> WrapIfPresent(IDoc doc)
        {
            return FastWrap<T>.CreateIfPresent(doc, this);
        } 

        public MemberSpecification<T> DefaultSpecification()
        {
            return new MemberSpecification<T>(this.ID);
        }
        public MemberSpecification<T> DefaultSpecification(string externalname)
        {
            return new MemberSpecification<T>(this.ID, externalname);
        }
    }
}
