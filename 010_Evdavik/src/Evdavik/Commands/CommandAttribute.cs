/*
 * Marks a method, at most once, as a command with a name and description; its EnumName puts all
 * such attributes into the collection called "Command".
 */
using System;
using Evdavik.Infrastructure.Attributes;
using System.Windows.Forms;

namespace Evdavik.Commands
{
	[AttributeUsage(AttributeTargets.Method, AllowMultiple=false)]
	class CommandAttribute : Evdavik.Infrastructure.Attributes.EnumClassAttribute
	{
		public CommandAttribute(string name, string description)
			: base(name, description)
		{
		}

		#region EnumClass
		/// <summary>
		/// Name der Attribut-Kollektion. Z.B. "Behandlung".
		/// </summary>
		public override string EnumName
		{
			get
			{
				return "Command";
			}
		}
		#endregion
	}
}
