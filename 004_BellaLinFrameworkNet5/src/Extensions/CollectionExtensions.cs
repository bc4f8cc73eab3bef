using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Text;

namespace BellaLin.Framework.Net5.Extensions
{
	/// <summary>
	/// Provides a set of static (Shared in Visual Basic) methods for querying
	/// objects that implement <see cref="IEnumerable{T}"/>
	/// </summary>
	public static class CollectionExtensions
	{
		#region Constructions

		/// <summary>
		/// Shared, non-thread-safe Random seeded from the tick count.
		/// </summary>
		private static Random random = new(Environment.TickCount);

		#endregion Constructions

		#region Methods

		public static IEnumerable<T> NotNull<T>(this IEnumerable<T> items) =>
			items.Where(item => item != null);

		/// <summary>
		/// Adds a range to the end of a collection.
		/// </summary>
		/// <typeparam name="T">The element type.</typeparam>
		/// <param name="collection">The collection.</param>
		/// <param name="newItems">The new items shall be added to target collection.</param>
		public static void AddRange<T>(
			this ICollection<T> collection, IEnumerable<T> newItems)
		{
			if (newItems == null) return;
			// Count() enumerates newItems once more, so a lazy sequence runs twice.
			if (newItems.Count() == 0) return;
			foreach (var item in newItems)
				collection.Add(item);
		}

		public static void AddDistinctRange<T>(
			this HashSet<T> collection, IEnumerable<T> newItems)
		{
			if (newItems == null) return;
			// HashSet.Add ignores duplicates, so only new items are stored.
			if (newItems.Count() == 0) return;
			foreach (var item in newItems)
				collection.Add(item);
		}

		public static void RemoveRange<T>(
			this HashSet<T> hashSet, IEnumerable<T> items)
		{
			// Items that are not in the set are ignored.
			foreach (T item in items)
				hashSet.Remove(item);
		}

		/// <summary>
		/// Adds a <see cref="KeyValuePair{TKey, TValue}"/> if the key isn't already
		/// in the <see cref="IDictionary{TKey, TValue}"/> or edits it if contained.
		/// </summary>
		/// <returns>
		/// The value of the added or edited <see cref="KeyValuePair{TKey,TValue}"/>
		/// </returns>
		public static TValue AddOrEdit<TKey, TValue>(
			this IDictionary<TKey, TValue> dictionary,
			KeyValuePair<TKey, TValue> keyValuePair)
		{
			return AddOrEdit(dictionary, keyValuePair.Key, keyValuePair.Value);
		}

		/// <summary>
		/// Adds a key/value pair if the key isn't already in the 
		/// <see cref="IDictionary{TKey, TValue}"/> or edits it if contained.
		/// </summary>
		/// <returns>
		/// The value of the added or edited <see cref="KeyValuePair{TKey,TValue}"/>
		/// </returns>
		public static TValue AddOrEdit<TKey, TValue>(
			this IDictionary<TKey, TValue> dictionary,
			TKey key, TValue value)
		{
			if (dictionary.ContainsKey(key)) dictionary[key] = value;
			else dictionary.Add(key, value);
			// Reads back through the indexer, so a dictionary that changes values on write returns
			// the stored value.
			return dictionary[key];
		}

		public static void AddOrUpdate<TKey, TValue>(
			this ConcurrentDictionary<TKey, TValue> dictionary,
			TKey key, TValue value)
		{
			// An existing value is replaced, not merged.
			dictionary.AddOrUpdate(key, value, (oldKey, oldValue) => value);
		}

		public static void AddOrIncrement<TKey>(
			this ConcurrentDictionary<TKey, int> dictionary,
			TKey key, int addingOffset = 0)
		{
			// A new key starts at 1 + addingOffset; an existing key always goes up by exactly 1
			// and the offset is ignored.
			dictionary.AddOrUpdate(
				key,
				(internalKey) => 1 + addingOffset,
				(internalKey, value) => value + 1);
		}

		public static void AddOrIncrement<TKey>(
			this Dictionary<TKey, int> dictionary,
			TKey key)
		{
			if (dictionary.ContainsKey(key))
				dictionary[key] += 1;
			else
				dictionary.Add(key, 1);
		}

		public static void AddOrSum<TKey>(
			this ConcurrentDictionary<TKey, int> dictionary,
			TKey key, int value)
		{
			// A new key starts at value; an existing one adds value, with int overflow wrapping
			// unchecked.
			dictionary.AddOrUpdate(
				key, (internalKey) => value,
				(internalKey, internalValue) => internalValue + value);
		}

		/// <summary>
		/// Returns the value associated to the given key or the
		/// types default value if the key was not found.
		/// </summary>
		/// <typeparam name="TKey">The keys type.</typeparam>
		/// <typeparam name="TValue">The values type.</typeparam>
		/// <param name="dictionary">The dictionary in that should be searched.</param>
		/// <param name="key">The key to search its value for.</param>
		/// <returns>The value for the given key.</returns>
		[DebuggerStepThrough]
		public static TValue SafeGet<TKey, TValue>(
			this IDictionary<TKey, TValue> dictionary,
			TKey key)
		{
			// Two lookups; a null key throws from ContainsKey.
			if (dictionary.ContainsKey(key)) return dictionary[key];
			return default;
		}

		/// <summary>
		/// Returns the value associated to the given key or the given
		/// default value if the key was not found.
		/// </summary>
		/// <typeparam name="TKey">The keys type.</typeparam>
		/// <typeparam name="TValue">The values type.</typeparam>
		/// <param name="dictionary">The dictionary in that should be searched.</param>
		/// <param name="key">The key to search its value for.</param>
		/// <param name="defaultValue">The default value to return.</param>
		/// <returns>The value for the given key.</returns>
		[DebuggerStepThrough]
		public static TValue SafeGet<TKey, TValue>(
			this IDictionary<TKey, TValue> dictionary,
			TKey key, TValue defaultValue)
		{
			if (dictionary.ContainsKey(key))
				return dictionary[key];
			return defaultValue;
		}

		public static TItem SafeGetAtIndex<TItem>(
			this IEnumerable<TItem> items, int index,
			TItem defaultValue = default(TItem))
		{
			if (items == null)
				return defaultValue;
			// Negative indexes are not rejected: Skip treats them as 0, so index -1 returns the
			// first element.
			if (index + 1 > items.Count())
				return defaultValue;

			var value =
				from element in items.Skip(index).Take(1)
				select element;

			// The Count check above guarantees exactly one element here.
			return value.Single();
		}

		/// <summary>
		/// Adds an item to the dictionary on a "safe" way.
		/// </summary>
		/// <typeparam name="TKey">The keys type.</typeparam>
		/// <typeparam name="TValue">The values type.</typeparam>
		/// <param name="dictionary">The dictionary that receives the new entry.</param>
		/// <param name="key">The key of the new entry.</param>
		/// <param name="value">The value of the new entry.</param>
		/// <returns>Indicates whether the adding was successful.</returns>
		public static bool SafeAdd<TKey, TValue>(
			this IDictionary<TKey, TValue> dictionary,
			TKey key, TValue value)
		{
			if (dictionary.ContainsKey(key)) return false;
			dictionary.Add(key, value);
			return true;
		}

		public static bool SafeRemove<TKey, TValue>(
			this IDictionary<TKey, TValue> dictionary,
			TKey key)
		{
			if (dictionary == null) return false;

			if (!dictionary.ContainsKey(key)) return false;
			dictionary.Remove(key);
			return true;
		}

		/// <summary>
		/// Gets the value belonging to the key if the dictionary contains it.
		/// Otherwise it adds a new entry with the given value.
		/// </summary>
		public static TValue AddOrGet<TKey, TValue>(
			this IDictionary<TKey, TValue> dictionary, TKey key, 
			TValue value)
		{
			if (dictionary.ContainsKey(key)) return dictionary[key];

			dictionary.Add(key, value);
			return value;
		}

		/// <summary>
		/// Gets the value belonging to the key if the dictionary contains it.
		/// Otherwise it adds a new entry with a value acquired by <paramref
		/// name="newValueCreator"/>.
		/// </summary>
		public static TValue AddOrGet<TKey, TValue>(
			this IDictionary<TKey, TValue> dictionary, TKey key,
			Func<TValue> newValueCreator)
		{
			if (dictionary.ContainsKey(key))
				return dictionary[key];

			var newValue = newValueCreator.Invoke();
			dictionary.Add(key, newValue);
			return newValue;
		}

		/// <summary>
		/// Gets the value belonging to the key if the dictionary contains it.
		/// Otherwise it adds a new entry with a value acquired by <paramref
		/// name="newValueCreator"/>.
		/// </summary>
		public static TValue AddOrGet<TKey, TValue>(
			this IDictionary<TKey, TValue> dictionary, TKey key,
			Func<TKey, TValue> newValueCreator)
		{
			if (dictionary.ContainsKey(key))
				return dictionary[key];

			var newValue = newValueCreator.Invoke(key);
			dictionary.Add(key, newValue);
			return newValue;
		}

		public static TItem AddOrGet<TItem>(
			this ICollection<TItem> collection, TItem item)
		{
			// Returns the argument, not the stored equal instance.
			if (collection.Contains(item)) return item;
			collection.Add(item);
			return item;
		}

		/// <summary>
		/// Compacts sorted, distinct ints into runs, e.g. {1,2,3,5,7,9,10} gives "1-3,5,7,9-10".
		/// With filterOnOddOrEven, step-2 runs get an "o" or "e" prefix: {1,3,5,8} gives "o1-5,8".
		/// </summary>
		public static string ConstructRangeDescription(
			this IEnumerable<int> range, bool filterOnOddOrEven = false)
		{
			if (range == null) return string.Empty;

			var list = 
				(from element in range.OrderBy(element => element)
				select element).Distinct().ToList();
			
			if (list.Count == 0) return string.Empty;

			// Sentinel that forces the last real run to be flushed; it is never printed. An input
			// containing int.MaxValue would form a run with it.
			list.Add(int.MaxValue);
			var sb1 = new StringBuilder();
			var sb2 = new StringBuilder();

			sb1.Append(list.First());
			var itemCount = list.Count;
			var innerLoops = 0;
			var beginInnerNumber = list.First();
			int? sequenceIncrement = null;
			for (var i = 1; i <= itemCount - 1; i++)
			{
				var x = list[i];
				var y = list[i - 1];

				// x - y overflows for far-apart values such as int.MinValue and a positive number,
				// so such gaps can be misread.
				if (x - y == 1)
					if (!sequenceIncrement.HasValue || sequenceIncrement == 1)
					{
						sequenceIncrement = 1;
						innerLoops++;
						continue;
					}

				if (filterOnOddOrEven && x - y == 2)
					if (!sequenceIncrement.HasValue || sequenceIncrement == 2)
					{
						sequenceIncrement = 2;
						innerLoops++;
						continue;
					}

				// A run of one number is written unchanged.
				if (innerLoops > 0)
				{
					if (sequenceIncrement == 1)
						sb1.Append("-" + (beginInnerNumber + innerLoops).ToString());
					else
					{
						if (beginInnerNumber.IsEven())
							sb1.Insert(0, "e");
						else
							sb1.Insert(0, "o");

						// Run end equals start + steps × 2, e.g. 1 with 2 steps gives 5.
						sb1.Append("-" + (beginInnerNumber + innerLoops * 2).ToString());
					}

					sb2.Append(sb1);
				}
				else
					sb2.Append(sb1);

				innerLoops = 0;

				// No new run after the sentinel, so no trailing comma.
				if (i < itemCount - 1)
				{
					beginInnerNumber = list[i];
					sb2.Append(",");
					sb1 = new StringBuilder();
					sb1.Append(beginInnerNumber);
					sequenceIncrement = null;
				}
			}

			return sb2.ToString();
		}

		/// <summary>
		/// Compares as multisets: order is ignored, duplicates and nulls must match in number.
		/// </summary>
		public static bool AreEqual<T>(
			this ICollection<T> firstCollection, ICollection<T> secondCollection)
		{
			if (firstCollection == null)
				return secondCollection == null;

			if (secondCollection == null)
				return false;

			//pre-evaluation
			if (firstCollection == secondCollection) return true;
			if (firstCollection.Count != secondCollection.Count)
				return false;
			if (firstCollection.Count == 0)
				return true;

			//detailed evaluation
			return !HaveMismatchedElement(firstCollection, secondCollection);
		}

		private static bool HaveMismatchedElement<T>(
			ICollection<T> first, ICollection<T> second)
		{
			var firstElementCounts = GetElementCounts(first);
			var secondElementCounts = GetElementCounts(second);

			int firstNullCount = firstElementCounts.Item2;
			int secondNullCount = secondElementCounts.Item2;

			// Null counts are held apart because Dictionary keys cannot be null.
			if (firstNullCount != secondNullCount ||
				 firstElementCounts.Item1.Count != secondElementCounts.Item1.Count)
				return true;

			foreach (var element in firstElementCounts.Item1)
			{
				var firstElementCount = element.Value;
				// A missing key leaves 0, which never equals a stored count of 1 or more.
				secondElementCounts.Item1.TryGetValue(element.Key, out int secondElementCount);
				if (firstElementCount != secondElementCount)
					return true;
			}

			return false;
		}

		private static Tuple<Dictionary<T, int>, int> GetElementCounts<T>(ICollection<T> collection)
		{
			var dictionary = new Dictionary<T, int>();
			var nullCount = 0;

			foreach (T element in collection)
			{
				if (element == null) 
					nullCount++;
				else
				{
					dictionary.TryGetValue(element, out int elementCount);
					elementCount++;
					dictionary[element] = elementCount;
				}
			}

			return new Tuple<Dictionary<T, int>, int>(dictionary, nullCount);
		}

		private static char ToHexDigit(int i)
		{
			// Input 0..15 gives '0'-'9' and 'A'-'F', uppercase.
			if (i < 10) return (char)(i + ("0").ToCharArray()[0]);
			return (char)(i - 10 + ("A").ToCharArray()[0]);
		}

		public static string ToHexString(this byte[] bytes)
		{
			var HexChars = new char[(bytes.Length * 2)];

			for (var I = 0; I <= bytes.Length - 1; I++)
			{
				// High nibble first, e.g. 0x3C gives "3C".
				HexChars[2 * I] = ToHexDigit(bytes[I] / 16);
				HexChars[2 * I + 1] = ToHexDigit(bytes[I] % 16);
			}

			return new string(HexChars);
		}

		public static string ToEnumerationString(
			List<string> elements, string separator = ",",
			string before = "", string after = "")
		{
			var enumeration = "";

			foreach (string item in elements)
				enumeration += before + item + after + separator;

			// Drops the final character, which assumes a one-character separator; other lengths
			// leave part of it.
			enumeration = enumeration.RemoveLastCharacter();
			return enumeration;
		}

		public static int FirstFreeNumber(
			this HashSet<int> usedNumbers, int minimumNumber,
			int maximumNumber = Int32.MaxValue, bool addToList = true)
		{
			var number = minimumNumber;
			// Returns maximumNumber when no free number lies below it; that value is not added to
			// the set.
			while (number < maximumNumber && usedNumbers.Contains(number))
				number++;

			if (addToList && number < maximumNumber)
				usedNumbers.Add(number);

			return number;
		}

		public static void InsertOrdered<T>(
			this IList<T> collection, T itemToInsert,
			ListSortDirection direction = ListSortDirection.Ascending,
			bool doNotInsertIfExists = false)
			where T : IComparable
		{
			var directionFactor = direction == ListSortDirection.Ascending ? 1 : -1;
			T beforeItem = default(T);
			var foundPreviousItem = false;

			foreach (var existingItem in collection)
			{
				// Only the sign of the result is used, so comparers that return other magnitudes
				// match as well.
				var compareResult = existingItem.CompareTo(itemToInsert);
				
				if (doNotInsertIfExists && compareResult == 0)
					return;
				
				if (Math.Sign(compareResult) == directionFactor)
				{
					beforeItem = existingItem;
					foundPreviousItem = true;
					break;
				}
			}

			if (!foundPreviousItem)
			{
				collection.Insert(collection.Count, itemToInsert);
				return;
			}

			// IndexOf finds the first equal item, which may not be the one matched above.
			var indexOfBeforeItem = collection.IndexOf(beforeItem);
			collection.Insert(indexOfBeforeItem, itemToInsert);
		}

		public static bool Swap<T>(this IList<T> collection, T elementOne, T elementTwo)
			where T : IEquatable<T>
		{
			if (collection == null) throw new ArgumentNullException("collection");

			var indexOne = collection.IndexOf(elementOne);
			if (indexOne == -1) return false;
			var indexTwo = collection.IndexOf(elementTwo);
			if (indexTwo == -1) return false;
			var temp = collection[indexOne];
			collection[indexOne] = collection[indexTwo];
			collection[indexTwo] = temp;
			return true;
		}

		public static bool AreIncremental(this IEnumerable<int> numbers)
		{
			// Sorted values minus their position stay constant only for a gap-free run, e.g. 4,5,6
			// gives 4,4,4. Duplicates or an empty input make it false or true respectively.
			return
				(from number in numbers orderby number select number)
				.Select((number, j) => number - j).Distinct()
				.Skip(1).Any() == false;
		}

		public static T GetRandomElement<T>(this IEnumerable<T> elements)
		{
			if (elements == null)
				throw new ArgumentNullException();

			var elementCount = elements.Count();
			// An empty sequence gives 0, so ElementAt throws.
			var randomNumber = random.Next(0, elementCount);

			return elements.ElementAt(randomNumber);
		}

		public static bool AllValuesAreDifferent<T>(this IEnumerable<T> collection)
		{
			if (collection == null) return true;
			var hashSet = new HashSet<T>();
			foreach (var value in collection)
			{
				// Null is allowed as a value and counts once.
				if (hashSet.Add(value) == false)
					return false;
			}

			return true;
		}

		public static TProperty MaxOrDefault<TSource, TProperty>(
			this IEnumerable<TSource> source,
			Func<TSource, TProperty> selector,
			TProperty defaultValue = default(TProperty))
		{
			// DefaultIfEmpty makes an empty source return the default value instead of throwing.
			return source.Select(selector).DefaultIfEmpty(defaultValue).Max();
		}

		public static TProperty MinOrDefault<TSource, TProperty>(
			this IEnumerable<TSource> source,
			Func<TSource, TProperty> selector,
			TProperty defaultValue = default(TProperty))
		{
			return source.Select(selector).DefaultIfEmpty(defaultValue).Min();
		}

		#endregion Methods
	}
}
