/*
 * Keeps one shared registry of service instances, addressed by typed keys whose names map to
 * IDType<Central> indices. Get looks an instance up and, only when none is stored, builds it in
 * Create, either through a registered ServiceInformation creator or the type's parameterless
 * constructor, then stores it. Each Set first detaches the old instance from change notification,
 * stores the new one, then attaches it. A stored service that implements INotifyPropertyChanged
 * therefore relays its PropertyChanged events to the handlers registered for its key. Creation
 * runs under one lock, and subscriber lists are kept per key in m_subscriptions.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using Evdavik.Intern;
using Evdavik.Collections;

namespace Evdavik
{
	public class Cat { };

	public interface ICentralServiceProvider
	{
		T Get<T>(Key<Central, T> key) where T : class;
	}
	public static class ICentralServiceProviderExtension
	{
		/// <summary>
		/// Turns the name into a typed key, so callers can pass plain strings.
		/// </summary>
		public static T Get<T>(this ICentralServiceProvider provider, string key) where T : class
		{
			return provider.Get<T>(new Key<Central, T>(key));
		}
	}


	public class Central : Evdavik.ICentralServiceProvider, ICentralServiceAcceptor
	{
		public static Central Instance { get; } = new Central();

		private readonly Evdavik.Collections.KeyedCollection<Central> m_services = new Collections.KeyedCollection<Central>();
		private readonly Evdavik.Collections.KeyedCollection<Central, ServiceInformation> m_serviceInformation = new Collections.KeyedCollection<Central, ServiceInformation>();
		private readonly Evdavik.Collections.KeyedCollection<Central, CentralSubscribers> m_subscriptions = new Collections.KeyedCollection<Central, CentralSubscribers>();

		private object Sync { get; } = new object();

		/// <summary>
		/// Indices of keys whose creation is in progress, used to detect a service that needs
		/// itself while being built.
		/// </summary>
		private HashSet<int> InCreation { get; } = new HashSet<int>();

		public delegate void InstanceChangedHandler(Evdavik.ICentralServiceProvider sender, IDType<Central> key);

		private Central() { }

		public T Get<T>(string key) where T : class
		{
			T myResult = m_services.Get<T>(key);
			if (myResult == null)
			{
				myResult = Create<T>(key);
			}
			return myResult;
		}

		public T Get<T>(Evdavik.Key<Central, T> key) where T : class
		{
			T myResult = m_services.Get<T>(key);
			if (myResult == null)
			{
				myResult = Create<T>(key.ID);
			}
			return myResult;
		}

		/// <summary>
		/// True only when a non-null instance is stored; unlike Get, it never triggers creation.
		/// </summary>
		public bool Created<T>(Evdavik.Key<Central, T> key) where T : class
		{
			return m_services.Get<T>(key) != null;
		}

		/// <summary>
		/// Returns null when the key has no creator and T has no parameterless constructor (not
		/// registered) or when creation yields null; nothing is stored in either case. A failing
		/// creator or constructor throws to the caller.
		/// </summary>
		private T Create<T>(IDType<Central> key) where T : class
		{
			lock (Sync)
			{
				T myExisting = m_services.Get<T>(key);
				if (myExisting != null)
					return myExisting;
				// lock is reentrant on the same thread, so a creator that asks for its own key,
				// directly or through another service, reaches this check and throws instead of
				// recursing.
				if (InCreation.Contains(key.Index))
					throw new InvalidOperationException("Circular dependency in service creation of " + key.Name);
				try
				{
					InCreation.Add(key.Index);
					var myInformation = m_serviceInformation[key];
					T myResult;
					if (myInformation == null)
					{
						myResult = Activator.CreateInstance<T>();
					}
					else
					{
						myResult = (T)myInformation.Creator(this);
					}
					// A null result is returned but not stored, so the next Get tries again.
					if (myResult != null)
						Set(key, myResult);
					return myResult;
				}
				catch (MissingMethodException) when (m_serviceInformation[key] == null)
				{
				}
				finally
				{
					// Clearing the mark even after a throw lets a later Get retry the creation.
					InCreation.Remove(key.Index);
				}
			}
			return null;
		}

		protected void Subscribe(Evdavik.IDType<Central> key, object value)
		{
			if (value is INotifyPropertyChanged changed)
			{
				if (m_subscriptions[key] == null)
					m_subscriptions[key] = new CentralSubscribers(key);
				changed.PropertyChanged += m_subscriptions[key].OnNotifyPropertyChanged;
			}
		}
		protected void Unsubscribe(Evdavik.IDType<Central> key, object value)
		{
			if (value is INotifyPropertyChanged changed)
			{
				CentralSubscribers myItem = m_subscriptions[key];
				if (myItem != null)
					changed.PropertyChanged -= myItem.OnNotifyPropertyChanged;
			}
		}

		public void Set<T>(string key, T value) where T : class
		{
			// Detaching the old instance first stops its later changes from reaching this key's
			// handlers.
			Unsubscribe(key, m_services.Get<T>(key));
			m_services.Set<T>(key, value);
			Subscribe(key, value);
		}

		public void Set<T>(Evdavik.Key<Central, T> key, T value) where T : class
		{
			Unsubscribe(key.ID, m_services.Get<T>(key));
			m_services.Set<T>(key, value);
			Subscribe(key.ID, value);
		}

		private void Set<T>(IDType<Central> key, T value) where T : class
		{
			Unsubscribe(key, m_services.Get<T>(key));
			m_services.Set<T>(key, value);
			Subscribe(key, value);
		}

		public void SetInformation(ServiceInformation value)
		{
			// Stored under the ID's name; an instance already created for that key stays, since
			// Get returns it before any creator is consulted.
			m_serviceInformation.Set<ServiceInformation>(value.ID.Name, value);
		}

		/// <summary>
		/// Handlers run when the stored instance raises PropertyChanged; storing a new instance
		/// through Set does not call them.
		/// </summary>
		public void Subscribe(object subscriber, IDType<Central> id, Central.InstanceChangedHandler handler)
		{
			if (m_subscriptions[id] == null)
				m_subscriptions[id] = new CentralSubscribers(id);
			m_subscriptions[id].Add(new CentralSubscriber(subscriber, handler));
		}

		public void Unsubscribe(object subscriber, IDType<Central> id)
		{
			if (m_subscriptions[id] == null)
				return;
			// Removes every entry registered for this subscriber object, compared by reference.
			m_subscriptions[id].Remove(subscriber);
		}
	}

	public class CentralKey<T> : Key<Central, T> where T : class
	{
		public CentralKey(string name) : base(name) { }

		public static implicit operator CentralKey<T>(string name)
		{
			return new CentralKey<T>(name);
		}
	}

	public class CentralSubscriber
	{
		public readonly Central.InstanceChangedHandler Handler;
		public readonly object Subscriber;

		internal CentralSubscriber(object subscriber, Central.InstanceChangedHandler handler)
		{
			Subscriber = subscriber;
			Handler = handler;
		}
	}

	public class CentralSubscribers
	{
		public IDType<Central> ID { get; }
		readonly List<CentralSubscriber> subscribers = new List<CentralSubscriber>();
		internal CentralSubscribers(IDType<Central> id)
		{
			ID = id;
		}
		public void Add(CentralSubscriber subscriber)
		{
			subscribers.Add(subscriber);
		}
		internal void OnNotifyPropertyChanged(object sender, PropertyChangedEventArgs args)
		{
			// Iterates a copy, so a handler may add or remove subscribers during dispatch; the
			// event's sender and arguments are dropped, and each handler gets the registry and
			// this key instead.
			foreach (var caller in subscribers.ToList())
			{
				caller.Handler.Invoke(Central.Instance, ID);
			}
		}
		public void Remove(object subscriber)
		{
			foreach (var caller in subscribers.Where(x => x.Subscriber == subscriber).ToList())
			{
				subscribers.Remove(caller);
			}
		}
	}
}
