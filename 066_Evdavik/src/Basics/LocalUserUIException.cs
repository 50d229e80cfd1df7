/*
 * Wraps another exception as inner, giving it an empty message.
 */
using System;

namespace Evdavik.Basics
{
	public class LocalUserUIException : Exception
	{
		public LocalUserUIException(Exception inner)
			: base(string.Empty, inner)
		{ }
	}
}
