/*
 * TryResult<TValue> carries a success flag and a value. The static TryResult class gives factories
 * with type inference, plus extension methods that call an out-parameter TryFunc and wrap its
 * outcome.
 */
namespace AlleVia.Common
{
    public static class TryResult
    {
        public static TryResult<TValue> Create<TValue>(bool result, TValue value = default(TValue))
            => TryResult<TValue>.Create(result, value);
        public static TryResult<TValue> Failed<TValue>()
            => TryResult<TValue>.Failed();
        public static TryResult<TValue> Succeeded<TValue>(TValue value)
            => TryResult<TValue>.Succeeded(value);
        /// <summary>
        /// Extension form, so a TryFunc delegate instance can call GetResult on itself.
        /// </summary>
        public static TryResult<TValue> GetResult<TValue>(this TryFunc<TValue> tryMethod)
            => TryResult<TValue>.GetResult(tryMethod);
        public static TryResult<TValue> GetResult<T1, TValue>(this TryFunc<T1, TValue> tryMethod, T1 arg1)
            => TryResult<TValue>.GetResult(tryMethod, arg1);
    }
    public struct TryResult<TValue> : ITryResult<TValue>
    {
        public TryResult(TValue value)
        {
            this.Result = true;
            this.Value = value;
        }
        public bool Result { get; set; }
        public TValue Value { get; set; }
        
        /// <summary>
        /// Unlike Succeeded, Create can pair Result false with a non-default value.
        /// </summary>
        public static TryResult<TValue> Create(bool result, TValue value = default(TValue))
            => new TryResult<TValue> { Result = result, Value = value };
        /// <summary>
        /// The default struct, with Result false and Value set to default(TValue).
        /// </summary>
        public static TryResult<TValue> Failed()
            => new TryResult<TValue>();
        public static TryResult<TValue> Succeeded(TValue value)
            => new TryResult<TValue>(value);
        public static TryResult<TValue> GetResult(TryFunc<TValue> tryMethod)
        {
            TValue result;

            // On failure the out value is discarded, so a failed result carries default(TValue)
            // whatever the try method wrote.
            return tryMethod(out result)
                ? TryResult<TValue>.Succeeded(result)
                : TryResult<TValue>.Failed();
        }
        public static TryResult<TValue> GetResult<T1>(TryFunc<T1, TValue> tryMethod, T1 arg1)
        {
            TValue result;

            return tryMethod(arg1, out result)
                ? TryResult<TValue>.Succeeded(result)
                : TryResult<TValue>.Failed();
        }
    }
}
