namespace IXRARIX.Core.Utility
{
    /// <summary>
    /// A result or the error message that stands in its place. A method returning Return&lt;T&gt;
    /// may return either a T or a string (the error); callers check Error before using Item.
    /// </summary>
    public class Return<T>
    {
        private readonly T mItem;

        private Return(T item, string error)
        {
            mItem = item;
            Error = error;
        }

        public string Error { get; }

        /// <summary>
        /// The result; throws when there is an error instead.
        /// </summary>
        public T Item => Error == null ? mItem : throw new IXRARIXException(Error);

        public static implicit operator Return<T>(T item) => new Return<T>(item, null);

        public static implicit operator Return<T>(string error) => new Return<T>(default(T), error);

        public static implicit operator T(Return<T> result) => result == null ? default(T) : result.Item;
    }
}
