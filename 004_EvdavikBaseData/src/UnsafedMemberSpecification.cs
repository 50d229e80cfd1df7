/*
 * Member specification with exactly the base behaviour: lability Saved, auto-created, and storage
 * chosen by the document.
 */
using System;
namespace Evdavik.BaseData
{
    public class UnsafedMemberSpecification : MemberSpecification
    {
        public UnsafedMemberSpecification(string name, Type ElementType) : base(name, ElementType)
        {
        }
    }
}
