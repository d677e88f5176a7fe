/*
 * Extension helpers that invoke delegates conditionally. SmartInvoke overloads skip a null
 * delegate. The Empty, Ex and EmptyEx families decide from a separate test sequence whether to
 * fire: Empty fires with empty sequences when the test sequence has no items, Ex fires with null
 * when it is null, and EmptyEx covers both cases. Try reports exceptions as false.
 */
using AlleVia.Common.Actions;
using System;
using System.Collections.Generic;
using System.Linq;

namespace AlleVia.Common.Extensions
{
    public static class ActionExtension
    {
        public static void SmartInvoke<T1, T2>(this Action<T1, T2> action, T1 param1, T2 param2)
        {
            if (action != null)
                action(param1, param2);
        }

        public static void SmartInvoke<T>(this Action<T> action, T param)
        {
            if (action != null)
                action(param);
        }
        /// <summary>
        /// System.Action is spelled out because both System and AlleVia.Common.Actions are
        /// imported, and the latter also declares an Action type.
        /// </summary>
        public static void SmartInvoke(this System.Action action)
        {
            if (action != null)
                action();
        }

        public static bool InvokeEmpty
            <TParam1, TParam2, TTest>(this Action<IEnumerable<TParam1>, IEnumerable<TParam2>> action, IEnumerable<TTest> testParam)
        {
            // A null testParam makes Any throw ArgumentNullException, so only an empty sequence
            // leads to the call. An empty list gives action(empty, empty) and true; a one-item
            // list gives false with no call.
            if (testParam.Any())
                return false;

            action(
                Enumerable.Empty<TParam1>(),
                Enumerable.Empty<TParam2>());
            return true;

        }

        public static bool InvokeEmpty<TParam, TTest>
            (this Action<IEnumerable<TParam>> action, IEnumerable<TTest> testParam)
        {
            if (testParam.Any())
                return false;

            action(
                Enumerable.Empty<TParam>());
            return true;

        }

        public static bool InvokeEx<TParam, TTest>
            (this Action<IEnumerable<TParam>> action, IEnumerable<TTest> testParam)
        {
            // Only null is tested here, so an empty but non-null testParam still returns false
            // without calling action.
            if (testParam != null)
                return false;

            action(null);
            return true;

        }

        public static bool InvokeEmptyEx
            <TParam1, TParam2, TTest>(this Action<IEnumerable<TParam1>, IEnumerable<TParam2>> action, IEnumerable<TTest> testParam)
        {
            // There are three outcomes: a null testParam calls action with nulls, an empty one
            // calls it with empty sequences, and any items return false.
            if (testParam != null)
                return InvokeEmpty(action, testParam);

            action(null, null);
            return true;

        }

        public static bool InvokeEmptyEx<TParam, TTest>
            (this Action<IEnumerable<TParam>> action, IEnumerable<TTest> testParam)
        {
            if (testParam != null)
                return InvokeEmpty(action, testParam);

            action(null);
            return true;

        }


        public static bool SmartInvokeEmpty
      <TParam1, TParam2, TTest>(this Action<IEnumerable<TParam1>, IEnumerable<TParam2>> action, IEnumerable<TTest> testParam)
        {
            // Unlike InvokeEmpty, a null action does not throw, and the method still returns true
            // for an empty testParam even though nothing ran.
            if (testParam.Any())
                return false;

            action.SmartInvoke(
                Enumerable.Empty<TParam1>(),
                Enumerable.Empty<TParam2>());
            return true;

        }

        public static bool SmartInvokeEmpty<TParam, TTest>
            (this Action<IEnumerable<TParam>> action, IEnumerable<TTest> testParam)
        {
            if (testParam.Any())
                return false;

            action.SmartInvoke(
                Enumerable.Empty<TParam>());
            return true;

        }

        public static bool SmartInvokeEx<TParam, TTest>
            (this Action<IEnumerable<TParam>> action, IEnumerable<TTest> testParam)
        {
            if (testParam != null)
                return false;

            // The cast gives the null argument the delegate's parameter type for the generic
            // SmartInvoke overload.
            action.SmartInvoke(
                (IEnumerable<TParam>)null);
            return true;

        }

        public static bool SmartInvokeEmptyEx
            <TParam1, TParam2, TTest>(this Action<IEnumerable<TParam1>, IEnumerable<TParam2>> action, IEnumerable<TTest> testParam)
        {
            if (testParam != null)
                return action.SmartInvokeEmpty(testParam);

            action.SmartInvoke(
                (IEnumerable<TParam1>)null,
                (IEnumerable<TParam2>)null);
            return true;

        }

        public static bool SmartInvokeEmptyEx<TParam, TTest>
            (this Action<IEnumerable<TParam>> action, IEnumerable<TTest> testParam)
        {
            if (testParam != null)
                return action.SmartInvokeEmpty(testParam);

            action.SmartInvoke(
                (IEnumerable<TParam>)null);
            return true;

        }


        public static void Invoke(this AlleVia.Common.Actions.Action action, object sender)
        {
            if (action != null)
                action.OnExec(sender, EventArgs.Empty);
        }

        public static bool Try(this System.Action method)
        {
            // Every exception is caught and discarded, so the caller learns only whether the call
            // succeeded, not why it failed.
            try
            {
                method();
                return true;
            }
            catch
            {
                return false;
            }
        }

        public static bool Try<T1>(this Action<T1> method, T1 arg1)
        {
            // arg1 is captured in a closure so this form reuses the parameterless Try.
            return Try(() => method(arg1));
        }

    }
}
