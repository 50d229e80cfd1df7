/*
 * Plain data holders for reported problems. A Problem carries an error code, a level, an optional
 * message and up to two parameters, and each constructor chains to the previous one to fill one
 * more field. Problems groups them into error and warning lists, which XML serialization writes as
 * repeated error and warning elements.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Evdavik.DropZone
{
	public class Problem
	{
		public String errorcode;
		public int level;
		public String param1;
		public String param2;
		public String message;

		/// <summary>
		/// XmlSerializer needs this parameterless constructor to create instances when reading.
		/// </summary>
		public Problem()
		{ }

		public Problem(String errorcode, int level)
		{
			this.errorcode = errorcode;
			this.level = level;
		}

		public Problem(String errorcode, int level, String message) : this(errorcode, level)
		{
			this.message = message;
		}

		public Problem(String errorcode, int level, String message, String param1) : this(errorcode, level, message)
		{
			this.param1 = param1;
		}

		public Problem(String errorcode, int level, String message, String param1, String param2) : this(errorcode, level, message, param1)
		{
			this.param2 = param2;
		}
	}

	public class Problems
	{
		[XmlElement("error")]
		public List<Problem> Errors;

		[XmlElement("warning")]
		public List<Problem> Warnings;


		public Problems()
		{
			Errors = new List<Problem>();
			Warnings = new List<Problem>();
		}
	}
}
