using System;
using System.Reflection;
using AlleVia.Common.Extensions;
using AlleVia.Common.Persistence;
using AlleVia.Common.Persistence.Reflection;

namespace AlleVia.Common.Base
{
    /// <summary>
    /// Encapsulates a runnable function.
    /// </summary>
    /// <typeparam name="TResult">Generic return result of the function.</typeparam>
    public class Function<TResult> : IFunction<TResult>, IRebindable
    {
        /// <summary>
        /// Kept in a mutable field so that RebindDelegates can swap the target. Execute always
        /// calls the current delegate.
        /// </summary>
        private System.Func<TResult> function;
        public Function(System.Func<TResult> function)
        {
            // Rejecting null here means Execute never calls a null delegate.
            function.ThrowIfNull();
            this.function = function;
        }
        public TResult Execute()
        {
            return function();
        }
        /// <summary>
        /// Rebinds delegates to another instance (Clone of this Method) 
        /// </summary>
        /// <param name="anotherInstance"></param>
        public void RebindDelegates(object anotherInstance)
        {
            anotherInstance.ThrowIfNull();
            MethodInfo cm;
            // Looks for a method on the new instance's type that matches the current delegate's
            // method, then binds it with that instance as the target. CreateDelegate throws
            // ArgumentException if the found method cannot bind to Func<TResult> with that target.
            if ((cm = anotherInstance.GetType().FindCompatibleMethod(function.Method)) != null)
                function = (Func<TResult>)Delegate.CreateDelegate(typeof(Func<TResult>), anotherInstance, cm);
            else
                throw new InvalidOperationException("Cannot find compatible method in given object type.");
        }
    }

    /// <summary>
    /// Encapsulates a runnable function.
    /// </summary>
    /// <typeparam name="TResult">Generic return result of the function.</typeparam>
    public class Function<T, TResult> : IFunction<TResult>, IRebindable
	{
	    /// <summary>
	    /// Same rules as the parameterless form: the delegate is non-null and can be replaced by
	    /// rebinding.
	    /// </summary>
	    private Func<T, TResult> function;
	    /// <summary>
	    /// Captured once at construction. Every Execute passes this same value, and rebinding
	    /// leaves it unchanged. For a reference type the shared object is passed, so changes made
	    /// between calls are seen.
	    /// </summary>
	    private T param;

	    public Function(Func<T, TResult> function, T param)
		{
		    function.ThrowIfNull();
		    this.function = function;
			this.param = param;
		}

	    public TResult Execute()
		{
			return function(param);
		}
        /// <summary>
        /// Rebinds delegates to another instance (Clone of this Method) 
        /// </summary>
        /// <param name="anotherInstance"></param>
        public void RebindDelegates(object anotherInstance)
        {
            anotherInstance.ThrowIfNull();
            MethodInfo cm;
            // Only the delegate target changes; the stored argument stays.
            if ((cm = anotherInstance.GetType().FindCompatibleMethod(function.Method)) != null)
                function = (Func<T, TResult>)Delegate.CreateDelegate(typeof(Func<T, TResult>), anotherInstance, cm);
            else
                throw new InvalidOperationException("Cannot find compatible method in given object type.");
        }
    }

    /// <summary>
    /// Encapsulates a runnable function with multiple arguments.
    /// </summary>
    /// <typeparam name="TResult">Generic return result of the function.</typeparam>
    public class Function<T1, T2, TResult> : IFunction<TResult>, IRebindable
	{
	    /// <summary>
	    /// The two arguments are fixed at construction and passed in this order on every Execute.
	    /// </summary>
	    private Func<T1, T2, TResult> function;
	    private T1 param1;
	    private T2 param2;

	    public Function(Func<T1, T2, TResult> function, T1 param1, T2 param2)
		{
		    function.ThrowIfNull();
		    this.function = function;
			this.param1 = param1;
			this.param2 = param2;
		}

	    public TResult Execute()
		{
			return function(param1, param2);
		}
        /// <summary>
        /// Rebinds delegates to another instance (Clone of this Method) 
        /// </summary>
        /// <param name="anotherInstance"></param>
        public void RebindDelegates(object anotherInstance)
        {
            anotherInstance.ThrowIfNull();
            MethodInfo cm;
            // Rebinding replaces the target and keeps param1 and param2.
            if ((cm = anotherInstance.GetType().FindCompatibleMethod(function.Method)) != null)
                function = (Func<T1, T2, TResult>)Delegate.CreateDelegate(typeof(Func<T1, T2, TResult>), anotherInstance, cm);
            else
                throw new InvalidOperationException("Cannot find compatible method in given object type.");
        }
    }

    /// <summary>
    /// Encapsulates a runnable function with multiple arguments.
    /// </summary>
    /// <typeparam name="TResult">Generic return result of the function.</typeparam>
    public class Function<T1, T2, T3, TResult> : IFunction<TResult>, IRebindable
	{
	    /// <summary>
	    /// The three arguments are captured once; only the delegate can change after construction.
	    /// </summary>
	    private Func<T1, T2, T3, TResult> function;
	    private T1 param1;
	    private T2 param2;
	    private T3 param3;

	    public Function(Func<T1, T2, T3, TResult> function, T1 param1, T2 param2, T3 param3)
		{
		    function.ThrowIfNull();
		    this.function = function;
			this.param1 = param1;
			this.param2 = param2;
			this.param3 = param3;
		}

	    public TResult Execute()
		{
			return function(param1, param2, param3);
		}
        /// <summary>
        /// Rebinds delegates to another instance (Clone of this Method) 
        /// </summary>
        /// <param name="anotherInstance"></param>
        public void RebindDelegates(object anotherInstance)
        {
            anotherInstance.ThrowIfNull();
            MethodInfo cm;
            // The compatible method must bind to Func<T1, T2, T3, TResult> on the given instance,
            // or CreateDelegate throws.
            if ((cm = anotherInstance.GetType().FindCompatibleMethod(function.Method)) != null)
                function = (Func<T1, T2, T3, TResult>)Delegate.CreateDelegate(typeof(Func<T1, T2, T3, TResult>), anotherInstance, cm);
            else
                throw new InvalidOperationException("Cannot find compatible method in given object type.");
        }
    }

    /// <summary>
    /// Encapsulates a runnable function with multiple arguments.
    /// </summary>
    /// <typeparam name="TResult">Generic return result of the function.</typeparam>
    public class Function<T1, T2, T3, T4, TResult> : IFunction<TResult>, IRebindable
	{
	    /// <summary>
	    /// Four captured arguments are reused unchanged by every Execute and by any rebinding.
	    /// </summary>
	    private Func<T1, T2, T3, T4, TResult> function;
	    private T1 param1;
	    private T2 param2;
	    private T3 param3;
	    private T4 param4;

	    public Function(Func<T1, T2, T3, T4, TResult> function, T1 param1, T2 param2, T3 param3, T4 param4)
		{
		    function.ThrowIfNull();
		    this.function = function;
			this.param1 = param1;
			this.param2 = param2;
			this.param3 = param3;
			this.param4 = param4;
		}

	    public TResult Execute()
		{
			return function(param1, param2, param3, param4);
		}

        /// <summary>
        /// Rebinds delegates to another instance (Clone of this Method) 
        /// </summary>
        /// <param name="anotherInstance"></param>
        public void RebindDelegates(object anotherInstance)
        {
            anotherInstance.ThrowIfNull();
            MethodInfo cm;
            if ((cm = anotherInstance.GetType().FindCompatibleMethod(function.Method)) != null)
                function = (Func<T1, T2, T3, T4, TResult>)Delegate.CreateDelegate(typeof(Func<T1, T2, T3, T4, TResult>), anotherInstance, cm);
            else
                throw new InvalidOperationException("Cannot find compatible method in given object type.");
        }
    }

    /// <summary>
    /// Encapsulates a runnable function with multiple arguments.
    /// </summary>
    /// <typeparam name="TResult">Generic return result of the function.</typeparam>
    public class Function<T1, T2, T3, T4, T5, TResult> : IFunction<TResult>, IRebindable
	{
	    /// <summary>
	    /// Five captured arguments; the same rebinding rules as the smaller forms apply.
	    /// </summary>
	    private Func<T1, T2, T3, T4, T5, TResult> function;
	    private T1 param1;
	    private T2 param2;
	    private T3 param3;
	    private T4 param4;
	    private T5 param5;

	    public Function(Func<T1, T2, T3, T4, T5, TResult> function, T1 param1, T2 param2, T3 param3, T4 param4, T5 param5)
		{
            function.ThrowIfNull();
            this.function = function;
			this.param1 = param1;
			this.param2 = param2;
			this.param3 = param3;
			this.param4 = param4;
			this.param5 = param5;
		}

	    public TResult Execute()
		{
			return function(param1, param2, param3, param4, param5);
		}
        /// <summary>
        /// Rebinds delegates to another instance (Clone of this Method) 
        /// </summary>
        /// <param name="anotherInstance"></param>
        public void RebindDelegates(object anotherInstance)
        {
            anotherInstance.ThrowIfNull();
            MethodInfo cm;
            if ((cm = anotherInstance.GetType().FindCompatibleMethod(function.Method)) != null)
                function = (Func<T1, T2, T3, T4, T5, TResult>)Delegate.CreateDelegate(typeof(Func<T1, T2, T3, T4, T5, TResult>), anotherInstance, cm);
            else
                throw new InvalidOperationException("Cannot find compatible method in given object type.");
        }
    }
}
