/*
 * Temporarily swaps the service registered under one key in a central provider and keeps earlier
 * services on a stack, so nested swaps unwind in reverse order. Replace saves the current service
 * and installs a new one. Restore puts the last saved one back and returns the service that was
 * active.
 */
using System;
using System.Collections.Generic;
namespace Evdavik.Basics
{
    public class ServiceStack<T> where T: class
    {
        private readonly ICentralServiceProvider serviceProvider;
        private readonly Key<Central, T> key;        
        private readonly ICentralServiceAcceptor acceptor;
        private readonly Stack<T> stack = new Stack<T>();

        public ServiceStack(ICentralServiceProvider provider, Key<Central, T> key)
        {
            this.serviceProvider = provider ?? throw new ArgumentNullException("provider");
            // The provider must also implement ICentralServiceAcceptor, because writing a service
            // back goes through that interface.
            this.acceptor = provider as ICentralServiceAcceptor ?? throw new ArgumentException("not of type ICentralServiceAcceptor", "provider");
            this.key = key;
        }
        public ServiceStack(ICentralServiceProvider provider, Key<Central,T> key, T newservice) : this(provider,key)
        {            
            Replace(newservice);
        }

        public void Replace(T newservice)
        {
            stack.Push(serviceProvider.Get<T>(key));
            acceptor.Set(key, newservice);
        }

        public T Restore()
        {
            T cur = serviceProvider.Get(key);            
            // Stack<T>.Pop throws InvalidOperationException when no Replace came before this call.
            acceptor.Set(key, stack.Pop());
            return cur;
        }        
    }
}
