/*
 * Object pools that hand out instances in order. After Clear they hand the same instances out
 * again instead of allocating, and the creator runs only when every pooled object is in use.
 */
using System;
using System.Collections.Generic;

namespace norlebex.Immo.Simulation
{
	public sealed class RecyclingFactory<T>
	{
		private List<T> objects;
		int InUse;
		Func<T> creator;
		int capacity;

		public RecyclingFactory(Func<T> c)
		{
			this.creator = c;
			objects = new List<T>();
			capacity = 0;
			InUse = 0;
		}

		public RecyclingFactory(Func<T> c, int initialCapacity)
		{
			this.creator=c;
			objects = new List<T>(initialCapacity);
			capacity = 0;
			InUse = 0;
		}

		public void Clear()
		{
			// Objects are not reset here, so callers must reinitialise each one they get.
			// References kept from before Clear alias the objects handed out again.
			InUse = 0;
		}

		public T Create()
		{
			if (InUse == capacity)
			{
				objects.Add(creator());
				capacity= objects.Count;
			}
			return objects[InUse++];
		}
	}

	public sealed class IndexedRecyclingFactory<T, TKey>
	{
		private List<T> objects;
		private int InUse;
		private Func<T> creator;

		public IndexedRecyclingFactory(Func<T> creator, Func<T, TKey> keyselector)
		{
			this.creator = creator;
			objects=new List<T>();
			InUse = 0;
		}

		public IndexedRecyclingFactory(Func<T> creator, int initialCapacity)
		{
			this.creator = creator;
			objects=new List<T>(initialCapacity);
			InUse = 0;
		}

		public void Clear()
		{
			InUse = 0;
		}

		public T Create()
		{
			if (InUse == objects.Count)
				objects.Add(creator());
			return objects[InUse++];
		}
	}
}
