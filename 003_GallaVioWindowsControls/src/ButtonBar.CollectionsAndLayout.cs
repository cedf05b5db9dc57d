/*
 * Keeps a ButtonBar's groups, and each group's items, in two IList collections, and supplies
 * per-style colours and layout sizes for drawing. GroupCollection wraps an ArrayList in groups.
 * After each change it updates the owner's selectedGroupIndex, makes sure a group is selected and
 * clears the owner's cached images. ItemCollection holds at most four items in a fixed array and
 * keeps the owning group's selectedIndex and the bar's scroll position in step before refreshing
 * the group. Both collections attach new members to their parent, give them a default text and the
 * bar's item fore colour, and enforce count caps with a plain Exception. ButtonBarDefaults
 * switches on Style, and each of its switches throws for a style it does not list.
 */
using System;
using System.Collections;
using System.Drawing;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;

namespace GallaVio.Windows.Controls {
	/// <summary>
	/// ButtonBar lets you easily build a modern user interface like those used across the Microsoft Office suite.
	/// </summary>
	public sealed partial class ButtonBar : Control {
		public partial class GroupCollection : IList {
			/// <summary>
			/// Appends through Insert, so all of Insert's defaults and selection rules apply. It
			/// refuses when the count already equals owner.visibleItemCount. The second check runs
			/// after Insert has stored the group and updated the selection, so a third group is in
			/// the collection when the exception is raised. The return value is the count after
			/// insertion, for example 3 for the third group, not the index it was stored at.
			/// </summary>
			[
			Description("Adds the specified group to the end of the group collection.")
			] // ButtonBar.GroupCollection.Add()
			public int Add([
				Description("The group to add to the end of the group collection.")
				] ButtonBar.Group value) {
				// figure out max items
				int max=owner.visibleItemCount; // MAX
				Exception ex=new Exception("Only "+max+" groups can be added in the trial version.");
				if(groups.Count==owner.visibleItemCount) throw ex;
				this.Insert(groups.Count,value);

				// check max items again
				if(groups.Count>2) throw ex;
				return groups.Count;
			}
			[
			Description("Removes all groups from the collection.")
			] //  ButtonBar.GroupCollection.Clear()
			public void Clear() {
				// Removes the groups and the selection, so the next group added is selected anew
				// and starts at its first item. Cached images are then rebuilt for the empty set.
				groups.Clear();
				owner.selectedGroupIndex=-1;
				owner.ClearCachedImages(true,false);
			}
			[
			Description("Determines if the specified group is a member of the collection.")
			] //  ButtonBar.GroupCollection.Contains()
			public bool Contains([
				Description("The group to locate in the collection.")
				] ButtonBar.Group value) {
				return groups.Contains(value);
			}
			[
			Description("Retrieves the index of the specified group in the collection.")
			] //  ButtonBar.GroupCollection.IndexOf()
			public int IndexOf([
				Description("The group to locate in the collection.")
				] ButtonBar.Group value) {
				return groups.IndexOf(value);
			}
			[
			Description("Inserts an existing group in the collection at the specified location.")
			] //  ButtonBar.GroupCollection.Insert()
			public void Insert([
				Description("The indexed location within the collection to insert the group.")
				] int index,[
				Description("The group to insert.")
				] ButtonBar.Group value) {
				// figure out max items
				int max=owner.visibleItemCount; // MAX
				Exception ex=new Exception("Only "+max+" groups can be added in the trial version.");
				if(groups.Count==owner.visibleItemCount) throw ex;

				// The group is attached to the bar before anything reads the bar's settings. Only
				// items whose foreColor is still Color.Empty take the bar's ItemForeColor, so
				// colours set earlier are kept.
				value.AssignParent(owner);
				// The default text uses the insert position counted from one, so inserting an
				// unnamed group at index 0 names it "Group 1", whatever other groups are already
				// called.
				if(value.Text.Length==0) value.Text="Group "+(index+1);

				// apply font/color
				foreach(Item item in value.Items)
					if(item!=null && item.foreColor==Color.Empty)
						item.foreColor=owner.ItemForeColor;

				groups.Insert(index,value);

				// check max items again
				if(groups.Count>2) throw ex;
				// A group that arrives selected takes over the selection. An unselected group
				// becomes the selection when it is the only group and no range is being added. An
				// unselected group inserted exactly at the selected index pushes the selected
				// group one place down, so the index is moved with it.
				if(value.Selected) {
					if(owner.selectedGroupIndex!=index) { // change selected group
						try {
							// When no group is selected, selectedGroupIndex is -1 and the
							// ArrayList indexer throws; the empty catch lets that case fall
							// through to taking the new index.
							this[owner.selectedGroupIndex].selected=false;
						} catch {}
					owner.selectedGroupIndex=index;
					}
				}
				else if(groups.Count==1 && !isAddingRange) value.Selected=true;
				else if(owner.selectedGroupIndex==index) owner.selectedGroupIndex++;
				// While isAddingRange is set, EnsureGroupSelected and the image rebuild are
				// skipped for each insert, and a lone first group is not auto-selected.
				if(!isAddingRange) {
					owner.EnsureGroupSelected(null);
					owner.ClearCachedImages(true,false);
				}
			}
			[
			Description("Removes a given group from the collection.")
			] //  ButtonBar.GroupCollection.Remove()
			public void Remove([
				Description("The group to remove from the collection.")
				] ButtonBar.Group value) {
				// c keeps the index of a removed selected group. After removal the group just
				// before it is selected, or the new first group when it was at index 0. For
				// example, removing selected B from [A,B,C] gives c=1, then 0, selecting A.
				// Removing selected A gives c=0, selecting B, which is now at index 0.
				bool change=false;
				int c=-1;
				// The selected group's index is dropped, so the group selected in its place is
				// selected anew even when it moves into the same index.
				if(value.Selected) {c=IndexOf(value); change=true; owner.selectedGroupIndex=-1;}
				// A group removed before the selected one moves the selected index down with it.
				else if(Contains(value) && IndexOf(value)<owner.selectedGroupIndex) owner.selectedGroupIndex--;
				groups.Remove(value);
				// When the last group is removed, nothing is selected and selectedGroupIndex stays
				// at -1.
				if(change && Count>0) {
					if(c>0) c--;
					owner.SelectedGroup=this[c];
				}
				// Cached images are rebuilt after every Remove, including removing a group that
				// was not in the collection.
				owner.ClearCachedImages(true,false);
			}
			[
			Description("Removes a given group from the collection.")
			] //  ButtonBar.GroupCollection.RemoveAt()
			public void RemoveAt([
				Description("The indexed location of the group in the collection.")
				] int index) {
				// Goes through Remove so the selection rules apply. An index outside 0..Count-1
				// throws from the indexer before anything changes.
				Remove(this[index]);
			}
			[
			Description("Gets whether the collection is a fixed size.")
			] //  ButtonBar.GroupCollection.IsFixedSize
			public bool IsFixedSize { get {return false;} }
			[
			Description("Gets whether the collection is read only.")
			] //  ButtonBar.GroupCollection.IsReadOnly
			public bool IsReadOnly { get {return false;} }
			[
			Description("Gets or sets the group at the specified indexed location in the collection.")
			] //  ButtonBar.GroupCollection.this[]
			public ButtonBar.Group this[[
				Description("The indexed location of the group in the collection.")
				] int index] {
				get {return (ButtonBar.Group)groups[index];}
				// Replacing a group here stores it directly. It skips Insert's parent assignment,
				// default text, fore colour and selection bookkeeping, and only rebuilds the
				// cached images.
				set {
					groups[index]=value;
					owner.ClearCachedImages(true,false);
				}
			}
			[
			Description("Adds the specified group to the end of the group collection.")
			] //  ButtonBar.GroupCollection.Add() [IList]
			public virtual int Add([
				Description("The group to add to the end of the group collection.")
				] object group) {
				// Each object overload accepts only ButtonBar.Group. Anything else, including
				// null, raises ArgumentException before the typed method runs.
				if(group is ButtonBar.Group) return Add((ButtonBar.Group)group);
				else throw new ArgumentException("group");
			}
			[
			Description("Determines if the specified group is a member of the collection.")
			] //  ButtonBar.GroupCollection.Contains() [IList]
			public virtual bool Contains([
				Description("The group to locate in the collection.")
				] object group) {
				if(group is ButtonBar.Group) return Contains((ButtonBar.Group)group);
				else throw new ArgumentException("group");
			}
			[
			Description("Retrieves the index of the specified group in the collection.")
			] //  ButtonBar.GroupCollection.IndexOf() [IList]
			public virtual int IndexOf([
				Description("The group to locate in the collection.")
				] object group) {
				if(group is ButtonBar.Group) return IndexOf((ButtonBar.Group)group);
				else throw new ArgumentException("group");
			}
			[
			Description("Inserts an existing group in the collection at the specified location.")
			] //  ButtonBar.GroupCollection.Insert() [IList]
			public virtual void Insert([
				Description("The indexed location within the collection to insert the group.")
				] int index,[
				Description("The group to insert.")
				] object group) {
				if(group is ButtonBar.Group) Insert(index,(ButtonBar.Group)group);
				else throw new ArgumentException("group");
			}
			[
			Description("Removes a given group from the collection.")
			] //  ButtonBar.GroupCollection.Remove() [IList]
			public virtual void Remove([
				Description("The group to remove from the collection.")
				] object group) {
				if(group is ButtonBar.Group) Remove((ButtonBar.Group)group);
				else throw new ArgumentException("group");
			}
			/// <summary>
			/// The explicit IList getter returns the stored object uncast, and the setter routes
			/// through the typed indexer so cached images are still cleared.
			/// </summary>
			object IList.this[int index] {
				get {return groups[index];}
				set {
					if(value is ButtonBar.Group) this[index]=(ButtonBar.Group)value;
					else throw new ArgumentException("value");
				}
			}
			[
			Description("Copies the elements of the collection to an System.Array, starting at a particular System.Array index.")
			] //  ButtonBar.GroupCollection.CopyTo()
			public virtual void CopyTo([
				Description("The one-dimensional System.Array that is the destination of the elements copied from the collection. The System.Array must have zero-based indexing.")
				] Array array, [
				Description("The zero-based index in array at which copying begins.")
				]  int index) {
				groups.CopyTo(array,index);
			}
			[
			Description("Gets the number of groups in the collection.")
			] //  ButtonBar.GroupCollection.Count
			public virtual int Count { get {return groups.Count;} }
			[
			Description("Gets a value indicating whether access to the ArrayList is synchronized (thread-safe).")
			] //  ButtonBar.GroupCollection.IsSynchronized
			public virtual bool IsSynchronized { get {return groups.IsSynchronized;} }
			[
			Description("Gets an object that can be used to synchronize access to the ArrayList.")
			] //  ButtonBar.GroupCollection.SyncRoot
			public virtual object SyncRoot { get {return groups.SyncRoot;} }
			/// <summary>
			/// The ArrayList enumerator runs over the live list, so adding or removing groups while
			/// enumerating throws InvalidOperationException on the next step.
			/// </summary>
			[
			Description("Returns an enumerator that can iterate through the ArrayList.")
			] //  ButtonBar.GroupCollection.GetEnumerator()
			public virtual IEnumerator GetEnumerator() {return groups.GetEnumerator();}
		}
		[
		Description("ItemCollection is a collection of items within a group."),
		TypeConverter(typeof(ButtonBar.ItemCollectionConverter))
		] // ButtonBar.ItemCollection
		public partial class ItemCollection : IList {
			/// <summary>
			/// Number of filled slots. Items always sit in items[0] through items[itemCount-1], and
			/// every later slot is null.
			/// </summary>
			private int itemCount;
			/// <summary>
			/// Set only while AddRange runs. It stops each Insert from auto-selecting a lone first
			/// item and from syncing and refreshing the group.
			/// </summary>
			private bool suppressUpdates;
			/// <summary>
			/// The item slots and the group that owns the collection.
			/// </summary>
			private Item[] items;
			private ButtonBar.Group owner;
			/// <summary>
			/// Four slots is also the most Insert will fill, because it throws once Count reaches
			/// 4, so the array never grows.
			/// </summary>
			internal ItemCollection(ButtonBar.Group owner) {
				items=new Item[4]; // initial size
				itemCount=0;
				suppressUpdates=false; // AddRange
				this.owner=owner;
			}
			/// <summary>
			/// For example, adding three items syncs the selection and refreshes the group once,
			/// after the loop, instead of three times. Because no single insert auto-selects here,
			/// SyncItemSelection(null) decides the selection afterwards.
			/// </summary>
			[
			Description("Adds a collection of items to this item collection.")
			] // ButtonBar.ItemCollection.AddRange()
			public virtual void AddRange(Item[] items) {
				if(items==null) throw new ArgumentNullException("items");
				suppressUpdates=true;
				foreach(Item item in items) Add(item);
				suppressUpdates=false;
				owner.SyncItemSelection(null);
				owner.RefreshGroup(true);
			}
			/// <summary>
			/// With a parent bar, the cap counts the items of every group in the bar. It throws
			/// when that total equals gapSize*2, so with gapSize 3 the seventh item is refused.
			/// Without a parent, only Insert's per-group cap of four applies. The return value is
			/// the count after insertion.
			/// </summary>
			[
			Description("Adds the specified item to the end of the item collection.")
			] // ButtonBar.ItemCollection.Add()
			public int Add([
				Description("The item to add to the end of the item collection.")
				] ButtonBar.Item value) {
				Exception ex=new Exception("Only 6 items can be added in the trial version, with a maximum of 4 per group.");
				if(owner.Parent!=null) {
					int nitems=0;
					foreach(Group group in owner.Parent.groupCollection) if(group!=null) nitems+=group.Items.Count;
					int max=owner.Parent.gapSize;
					if(nitems==max*2) throw ex; // MAX
				}
				this.Insert(Count,value);
				if(owner.Parent==null && Count>4) throw ex; // MAX
				return Count;
			}
			[
			Description("Removes all items from the collection.")
			] // ButtonBar.ItemCollection.Clear()
			public void Clear() {
				// The array is replaced by four empty slots rather than nulled one by one.
				// selectedIndex goes to -1 because no item is left to select.
				itemCount=0;
				items=new Item[4];
				owner.selectedIndex = -1;
				// The selected group starts again at its top, as no item is left to scroll to.
				if(owner.Parent!=null && owner.selected) {owner.Parent.firstVisibleIndex=0; owner.Parent.scrollBias=0;}
				owner.RefreshGroup(true);
			}
			[
			Description("Determines if the specified item is a member of the collection.")
			] // ButtonBar.ItemCollection.Contains()
			public bool Contains([
				Description("The item to locate in the collection.")
				] ButtonBar.Item value) {
				// Compares by reference across all four slots, skipping null slots, so it gives
				// the same answer whatever itemCount is.
				foreach(Item item2 in items) if(item2!=null && item2==value) return true;
				return false;
			}
			[
			Description("Retrieves the index of the specified item in the collection.")
			] // ButtonBar.ItemCollection.IndexOf()
			public int IndexOf([
				Description("The item to locate in the collection.")
				] ButtonBar.Item value) {
				// Because filled slots are contiguous from index 0, the slot position found here
				// is the item's index in the collection. -1 means no slot holds that reference.
				int i=0;
				foreach(Item item2 in items) {
					if(item2!=null && item2==value) return i;
					i++;
				}
				return -1;
			}
			[
			Description("Inserts an existing item in the collection at the specified location.")
			] // ButtonBar.ItemCollection.Insert()
			public void Insert([
				Description("The indexed location within the collection to insert the item.")
				] int index,[
				Description("The item to insert.")
				] ButtonBar.Item item) {
				// Checks run in this order: the bar-wide total, then the item is attached to the
				// group and given its default text and colour, then the per-group cap of four, and
				// last the index range. Valid indexes run from 0 to itemCount inclusive, where
				// itemCount means append.
				Exception ex=new Exception("Only 6 items can be added in the trial version, with a maximum of 4 per group.");
				if(owner.Parent!=null) {
					int nitems=0;
					foreach(Group group in owner.Parent.groupCollection) if(group!=null) nitems+=group.Items.Count;
					int max=owner.Parent.gapSize;
					if(nitems==max*2) throw ex; // MAX
				}

				item.AssignGroup(owner);
				// Default text counts from one at the insert position, so an unnamed item inserted
				// at index 0 becomes "Item 1".
				if(item.Text.Length==0) item.Text="Item "+(index+1);
				if(item.foreColor==Color.Empty && owner.Parent!=null)
					item.foreColor=owner.Parent.ItemForeColor;

				if(Count==4) throw ex; // MAX
				if(index<0 || index>itemCount)
					throw new ArgumentOutOfRangeException("index",index,"Cannot Insert at the specified index because it was out of range.");
				// Inserting at the end fills the next empty slot. Otherwise the slots are rebuilt
				// with a shift: inserting X at 1 into [A,B,C] copies A, moves B and C up to 2 and
				// 3, and places X at 1, giving [A,X,B,C].
				if(index==itemCount)
					items[index]=item;
				else {
					Item[] temp=new Item[4];
					for(int i=0;i<index;i++) temp[i]=items[i];
					for(int i=index+1;i<=itemCount;i++) temp[i]=items[i-1];
					temp[index]=item;
					items=new Item[4];
					temp.CopyTo(items,0);
				}
				itemCount++;
				// A selected item replaces the current selection. Otherwise a lone first item is
				// auto-selected unless AddRange is running.
				if(item.Selected) {
					if(owner.selectedIndex!=index) { // change selected item
						try {
							// With no selected item, selectedIndex is -1. The array access then
							// throws IndexOutOfRangeException, and the empty catch ignores it.
							this[owner.selectedIndex].selected=false;
						} catch {}
						owner.selectedIndex=index;
					}
				}
				else if(Count==1 && !suppressUpdates) item.Selected=true;
				// An item inserted at or before the selected one moves the selected index up.
				else if(owner.selectedIndex>=index) owner.selectedIndex++;
				// During AddRange these calls are deferred to the single sync and refresh at the
				// end of AddRange.
				if(!suppressUpdates) {
					owner.SyncItemSelection(null);
					owner.RefreshGroup(true);
				}
			}

			[
			Description("Removes a given item from the collection.")
			] // ButtonBar.ItemCollection.Remove()
			public void Remove([
				Description("The item to remove from the collection.")
				] ButtonBar.Item value) {
				// Whether the item was selected is read before the item leaves the collection. An
				// item not in the collection raises ArgumentException, and nothing is changed.
				bool selected=false;
				int value_index=IndexOf(value);
				if(value.Selected) selected=true;
				if(value_index==-1) throw new ArgumentException("Item not found in collection","value");
				// Removing the last filled slot just nulls it. Otherwise later items move down one
				// slot: removing B from [A,B,C] gives [A,C,null,null].
				if(value_index==itemCount-1)
					items[value_index]=null;
				else {
					Item[] temp=new Item[4];
					for(int i=0;i<value_index;i++) temp[i]=items[i];
					for(int i=value_index+1;i<itemCount;i++) temp[i-1]=items[i];
					items=new Item[4];
					temp.CopyTo(items,0);
				}
				itemCount--;
				// The selected group, scrolled to an item that is no longer there, starts again at
				// its top.
				if(owner.Parent!=null && owner.selected && owner.Parent.firstVisibleIndex>=itemCount) {owner.Parent.firstVisibleIndex=0; owner.Parent.scrollBias=0;}
				// An item removed before the selected one moves the selected index down.
				if(!selected && value_index<owner.selectedIndex) owner.selectedIndex--;
				// When the selected item is removed, the first remaining enabled item, in slot
				// order, is selected. If no enabled item remains, nothing is selected here.
				if(selected)
					foreach(Item item in items) {
						if(item!=null && item.Enabled) {
							item.Selected=true;
							break;
						}
					}
				owner.RefreshGroup(true);
			}
			[
			Description("Removes a given item from the collection.")
			] // ButtonBar.ItemCollection.RemoveAt()
			public void RemoveAt([
				Description("The indexed location of the item in the collection.")
				] int index) {
				// Routes through Remove so the selection and scroll rules apply. The indexer
				// returns null for an empty slot in 0..3, and Remove then throws on
				// value.Selected.
				Remove(this[index]);
			}
			[
			Description("Gets whether the collection is a fixed size.")
			] // ButtonBar.ItemCollection.IsFixedSize
			public bool IsFixedSize { get {return false;} }
			[
			Description("Gets whether the collection is read only.")
			] // ButtonBar.ItemCollection.IsReadOnly
			public bool IsReadOnly { get {return false;} }
			[
			Description("Gets or sets the item at the specified indexed location in the collection.")
			] // ButtonBar.ItemCollection.this[]
			public ButtonBar.Item this[[
				Description("The indexed location of the item in the collection.")
				] int index] {
				// Reads the raw slot. Index itemCount..3 returns null instead of throwing, and
				// only indexes outside 0..3 throw.
				get {return items[index];}
				set {
					// Stores into the slot directly without changing itemCount, attaching the item
					// to the group or updating the selection. Setting an empty slot does not make
					// it count.
					items[index]=value;
					owner.RefreshGroup(true);
				}
			}
			[
			Description("Adds the specified item to the end of the item collection.")
			] // ButtonBar.ItemCollection.Add() [IList]
			public virtual int Add([
				Description("The item to add to the end of the item collection.")
				] object item) {
				if(item is ButtonBar.Item) return Add((ButtonBar.Item)item);
				else throw new ArgumentException("item");
			}
			[
			Description("Determines if the specified item is a member of the collection.")
			] // ButtonBar.ItemCollection.Contains() [IList]
			public virtual bool Contains([
				Description("The item to locate in the collection.")
				] object item) {
				if(item is ButtonBar.Item) return Contains((ButtonBar.Item)item);
				else throw new ArgumentException("item");
			}
			[
			Description("Retrieves the index of the specified item in the collection.")
			] // ButtonBar.ItemCollection.IndexOf() [IList]
			public virtual int IndexOf([
				Description("The item to locate in the collection.")
				] object item) {
				if(item is ButtonBar.Item) return IndexOf((ButtonBar.Item)item);
				else throw new ArgumentException("item");
			}
			[
			Description("Inserts an existing item in the collection at the specified location.")
			] // ButtonBar.ItemCollection.Insert() [IList]
			public virtual void Insert([
				Description("The indexed location within the collection to insert the item.")
				] int index,[
				Description("The item to insert.")
				] object item) {
				if(item is ButtonBar.Item) Insert(index,(ButtonBar.Item)item);
				else throw new ArgumentException("item");
			}
			[
			Description("Removes a given item from the collection.")
			] // ButtonBar.ItemCollection.Remove() [IList]
			public virtual void Remove([
				Description("The item to remove from the collection.")
				] object item) {
				if(item is ButtonBar.Item) Remove((ButtonBar.Item)item);
				else throw new ArgumentException("item");
			}
			/// <summary>
			/// The explicit IList getter reads the raw slot like the typed indexer, and the setter
			/// accepts only ButtonBar.Item.
			/// </summary>
			object IList.this[int index] {
				get {return items[index];}
				set {
					if(value is ButtonBar.Item) this[index]=(ButtonBar.Item)value;
					else throw new ArgumentException("value");
				}
			}
			[
			Description("Copies the elements of the collection to an System.Array, starting at a particular System.Array index.")
			] // ButtonBar.ItemCollection.CopyTo()
			public virtual void CopyTo([
				Description("The one-dimensional System.Array that is the destination of the elements copied from the collection. The System.Array must have zero-based indexing.")
				] Array array, [
				Description("The zero-based index in array at which copying begins.")
				]  int index) {
				// Copies only the itemCount filled slots, so the destination needs room from index
				// to index+Count-1.
				for(int i=0;i<itemCount;i++) {
					array.SetValue(items[i],index+i);
				}
			}
			[
			Description("Gets the number of items in the collection.")
			] // ButtonBar.ItemCollection.Count
			public virtual int Count { get {return itemCount;} }
			/// <summary>
			/// Reports the array's own value, which for a plain array is false.
			/// </summary>
			[
			Description("Gets a value indicating whether access to the ArrayList is synchronized (thread-safe).")
			] // ButtonBar.ItemCollection.IsSynchronized
			public virtual bool IsSynchronized { get {return items.IsSynchronized;} }
			/// <summary>
			/// Returns the current array. Insert with a shift, Remove with a shift, and Clear all
			/// replace items with a new array, so the object returned here changes after those
			/// calls.
			/// </summary>
			[
			Description("Gets an object that can be used to synchronize access to the ArrayList.")
			] // ButtonBar.ItemCollection.SyncRoot
			public virtual object SyncRoot { get {return items.SyncRoot;} }
			[
			Description("Returns an enumerator that can iterate through the ArrayList.")
			] // ButtonBar.ItemCollection.GetEnumerator()
			public virtual IEnumerator GetEnumerator() {
				// The enumerator walks a copy of the filled slots. Changing the collection while
				// enumerating neither affects the loop nor throws.
				Item[] snapshot=new Item[itemCount];
				for(int i=0;i<itemCount;i++) snapshot[i]=items[i];
				return snapshot.GetEnumerator();
			}
		}
		internal partial class ButtonBarDefaults {
			/// <summary>
			/// Spacing constants shared by all styles. Changing one shifts every layout and hotspot
			/// that reads it.
			/// </summary>
			private const int LayoutMetric01=1;
			private const int LayoutMetric02=4;
			private const int LayoutMetric03=6;
			private const int LayoutMetric04=0;
			private const int LayoutMetric05=7;
			private const int LayoutMetric06=2;
			private const int LayoutMetric07=0;
			private const int LayoutMetric08=2;
			private const int LayoutMetric09=8;
			private const int LayoutMetric10=10;
			private const int LayoutMetric11=2;
			private const int LayoutMetric12=0;
			private const int LayoutMetric13=6;
			private const int LayoutMetric14=20;
			private const int LayoutMetric15=4;
			private const int LayoutMetric16=7;
			private const int LayoutMetric17=1;
			private const int LayoutMetric18=1;
			private const int LayoutMetric19=0;
			private const int LayoutMetric20=4;
			private const int LayoutMetric21=6;
			private const int LayoutMetric22=0;
			private const int LayoutMetric23=0;
			private const int LayoutMetric24=0;
			private const int LayoutMetric25=11;
			private const int LayoutMetric26=0;
			private const int LayoutMetric27=4;
			private const int LayoutMetric28=0;
			private const int LayoutMetric29=1;
			private const int LayoutMetric30=0;
			private const int LayoutMetric31=0;
			private const int LayoutMetric32=2;
			private const int LayoutMetric33=2;
			private const int LayoutMetric34=6;
			private const int LayoutMetric35=4;
			private const int LayoutMetric36=2;
			private const int LayoutMetric37=0;
			private const int LayoutMetric38=7;
			/// <summary>
			/// Chooses every switch branch below. A style value missing from a switch makes that
			/// member throw.
			/// </summary>
			internal ButtonBarStyle Style;
			internal ButtonBarDefaults(ButtonBarStyle style) {Style=style;}
			/// <summary>
			/// Normal state uses highlight on top and shadow below, with no inner border. For the
			/// Office and Outlook styles, Hover and Pressed swap the colours: hover has highlight
			/// over dark shadow, and pressed has dark shadow over highlight, with the inner pair
			/// swapped the same way. States other than Hover and Pressed keep the normal values.
			/// </summary>
			internal void GetColorScheme(ButtonBar parent,ItemState state,out Color borderTop,out Color borderBottom,out Color innerBorderTop,out Color innerBorderBottom) {
				borderTop=parent.highlightColor;
				borderBottom=parent.shadowColor;
				innerBorderTop=Color.Empty;
				innerBorderBottom=Color.Empty;
				switch(Style) {
					case ButtonBarStyle.OutlookXP:
					case ButtonBarStyle.Outlook:
					case ButtonBarStyle.OfficeXP:
					case ButtonBarStyle.Office:
						switch(state) {
							case ItemState.Hover:
								borderTop=parent.highlightColor;
								borderBottom=parent.darkShadowColor;
								innerBorderTop=parent.groupBackColor;
								innerBorderBottom=parent.shadowColor;
								break;
							case ItemState.Pressed:
								borderTop=parent.darkShadowColor;
								borderBottom=parent.highlightColor;
								innerBorderTop=parent.shadowColor;
								innerBorderBottom=parent.groupBackColor;
								break;
						}
						break;
					// -----------------------------------------------------------------------------
					case ButtonBarStyle.VisualStudio:
						// Visual Studio style only recolours the Pressed state. Hover keeps the
						// normal-state values, with empty inner border colours.
						if(state==ItemState.Pressed) {
							borderTop=parent.darkShadowColor;
							borderBottom=ControlPaint.Light(parent.groupBackColor);
							innerBorderTop=parent.shadowColor;
							innerBorderBottom=parent.groupBackColor;
						}
						break;
					// -----------------------------------------------------------------------------
					default:
						throw new Exception("Drawing setting not present for style '"+Style+"'");
				}
			}
			/// <summary>
			/// Only the image list's Width is read. Callers use it for both sides of the image, as
			/// GetItemLayout does with imw by imw. Without a list, the fallback is 32 for large
			/// images and 16 for small.
			/// </summary>
			internal int GetImageSize(ButtonBar parent,bool large) {
				if(large) {
					if(parent.largeImageList!=null) return parent.largeImageList.ImageSize.Width;
					else return 32;
				}
				else {
					if(parent.smallImageList!=null) return parent.smallImageList.ImageSize.Width;
					else return 16;
				}
			}
			/// <summary>
			/// Every listed style gives the same offset, (1,1).
			/// </summary>
			internal Point GetItemCheckedOffset() {
				switch(Style) {
					case ButtonBarStyle.OutlookXP:
					case ButtonBarStyle.Outlook:
					case ButtonBarStyle.VisualStudio:
					case ButtonBarStyle.OfficeXP:
					case ButtonBarStyle.Office:
						return new Point(LayoutMetric17,LayoutMetric17);
					// -----------------------------------------------------------------------------
					default:
						throw new Exception("GetItemCheckedOffset not set for style '"+Style+"'");
				}
			}
			/// <summary>
			/// False for the Outlook styles and true for the other three listed styles.
			/// </summary>
			internal bool ItemTextMoves {
				get {
					switch(Style) {
						case ButtonBarStyle.OutlookXP:
						case ButtonBarStyle.Outlook:
							return false;
						// -----------------------------------------------------------------------------
						case ButtonBarStyle.VisualStudio:
						case ButtonBarStyle.OfficeXP:
						case ButtonBarStyle.Office:
							return true;
						// -----------------------------------------------------------------------------
						default:
							throw new Exception("ItemTextMoves not set for style '"+Style+"'");
					}
				}
			}
			/// <summary>
			/// The hotspot is relative to the item's bounds, and its image width always comes from
			/// the large image size, even in small view. Example for the image-border case with a
			/// 32-pixel image and an item 100 wide: w=36, left=32, left2=26, width=48,
			/// height=2+36+20=58. The full-width case spans the item, starting 1 down and 2 shorter
			/// than its height.
			/// </summary>
			internal Rectangle GetItemHotspot(ButtonBar.Item item) {
				// get image width
				int imw=GetImageSize(item.Parent.Parent,true);
				switch(Style) {
					case ButtonBarStyle.OutlookXP:
					case ButtonBarStyle.Outlook:
						// Outlook styles use the image-shaped hotspot only in large view with an
						// image border. Small view always uses the full-width strip, and any other
						// view throws.
						switch(item.Parent.View) {
							case ButtonBarView.LargeIcons:
								if(item.Parent.Parent.itemBorderStyle==ButtonBarItemBorder.Image) {
									int w=imw+LayoutMetric20;
									int left=(item.bounds.Width-w)/2;
									int left2=left-LayoutMetric21;
									if(left2<0) left2=0;
									int width=w+12;
									int height=LayoutMetric06+w+LayoutMetric14;
									return new Rectangle(left2,0,width,height);
								}
								else return new Rectangle(0,LayoutMetric17,item.bounds.Width,item.bounds.Height-LayoutMetric11);
							// -----------------------------------------------------------------------------
							case ButtonBarView.SmallIcons:
								return new Rectangle(0,LayoutMetric17,item.bounds.Width,item.bounds.Height-LayoutMetric11);
							// -----------------------------------------------------------------------------
							default:
								throw new Exception("GetItemHotspot not set for style '"+Style+"' view '"+item.Parent.View+"'");
						}
						// -----------------------------------------------------------------------------
					case ButtonBarStyle.OfficeXP:
					case ButtonBarStyle.Office:
						// The Office styles ignore the view and choose between the image-shaped
						// and full-width hotspot on itemBorderStyle alone.
						if(item.Parent.Parent.itemBorderStyle==ButtonBarItemBorder.Image) {
							int w=imw+LayoutMetric20;
							int left=(item.bounds.Width-w)/2;
							int left2=left-LayoutMetric21;
							if(left2<0) left2=0;
							int width=w+12;
							int height=LayoutMetric06+w+LayoutMetric14;
							return new Rectangle(left2,0,width,height);
						}
						else return new Rectangle(0,LayoutMetric17,item.bounds.Width,item.bounds.Height-LayoutMetric11);
					// -----------------------------------------------------------------------------
					case ButtonBarStyle.VisualStudio:
						return new Rectangle(0,LayoutMetric17,item.bounds.Width,item.bounds.Height-LayoutMetric11);
					// -----------------------------------------------------------------------------
					default:
						throw new Exception("GetItemHotspot not set for style '"+Style+"'");
				}
			}

			/// <summary>
			/// Lays out an item at y within width, in the coordinates of its group's items image. It
			/// sets item.bounds and item.textBounds and returns the rectangle that takes the fill and
			/// border (the image box, or the whole item for ButtonBarItemBorder.Full), where the
			/// image goes and how the text is formatted. The large view puts the text under the
			/// image, the small view beside it.
			/// </summary>
			internal void GetItemLayout(Graphics g,int y,int width,ref ButtonBar.Item item,out Rectangle rect,out Rectangle imageRect,out StringFormat format) {
				// Visual Studio style is always laid out as small, whatever the group's View.
				ButtonBar parent=item.Parent.Parent;
				bool large=item.Parent.View==ButtonBarView.LargeIcons && Style!=ButtonBarStyle.VisualStudio;
				int imw=GetImageSize(parent,large);
				// The image box is the image plus 4, which leaves a 2 margin on each side,
				// matching the image rectangle placed 2 inside the box at the end of this method.
				int box=imw+LayoutMetric20;
				// 0 lines means no text, -1 any number of lines.
				int lines=large?parent.largeItemMaxLines:parent.smallItemMaxLines;
				HorizontalAlignment imageAlignment=TextUtilities.MirrorHorizontalAlignment(large?parent.largeItemImageAlignment:parent.smallItemImageAlignment,parent.RightToLeft);
				format=new StringFormat(StringFormatFlags.LineLimit);
				// A single-line limit also turns off wrapping, so measurement and drawing keep the
				// text on one line and rely on the trimming setting.
				if(lines==1) format.FormatFlags|=StringFormatFlags.NoWrap;
				format.Alignment=TextUtilities.MirrorStringAlignment(large?parent.largeItemAlignment:parent.smallItemAlignment,parent.RightToLeft);
				format.LineAlignment=large?StringAlignment.Near:StringAlignment.Center;
				format.Trimming=large?parent.largeItemTrimming:parent.smallItemTrimming;
				// Large view keeps a 2 margin on each side, so width 100 leaves 96 for text. Small
				// view also takes off the box and a third margin: with a 16 image, 100-20-6 leaves
				// 74.
				int textWidth=large?width-2*LayoutMetric11:width-box-3*LayoutMetric11;
				int textHeight=0;
				if(lines!=0) {
					Font font=item.Font;
					int lineHeight=(int)Math.Ceiling(TextUtilities.MeasureTextHeight(g,font));
					// Measuring at a width of at least 1 keeps a very narrow item from passing
					// zero or a negative width. The height is then capped at the line limit and
					// raised to at least one line, so an empty text still gets one line of space.
					textHeight=(int)Math.Ceiling(g.MeasureString(item.Text,font,Math.Max(textWidth,1),format).Height);
					if(lines>0) textHeight=Math.Min(textHeight,lines*lineHeight);
					textHeight=Math.Max(textHeight,lineHeight);
					font.Dispose();
				}
				int boxX;
				switch(imageAlignment) {
					case HorizontalAlignment.Left: boxX=LayoutMetric11; break;
					case HorizontalAlignment.Right: boxX=width-box-LayoutMetric11; break;
					// Centre alignment centres the box only in large view. In small view it sits
					// at the left margin like Left alignment.
					default: boxX=large?(width-box)/2:LayoutMetric11; break;
				}
				Rectangle boxRect;
				if(large) {
					// Image box at the top, text under it.
					boxRect=new Rectangle(boxX,y+LayoutMetric06,box,box);
					// Large example at width 100 with a 32 image: the box is at x=32, y+2, and is
					// 36 square. The text starts at y+40, and the item height is 40 plus the text
					// height plus 4.
					item.textBounds=new Rectangle(LayoutMetric11,boxRect.Bottom+LayoutMetric11,textWidth,textHeight);
					item.bounds=new Rectangle(0,y,width,item.textBounds.Bottom+LayoutMetric15-y);
				}
				else {
					// Image box at the side, text beside it, both centred on the row.
					int height=Math.Max(box,textHeight)+2*LayoutMetric11;
					// Small example with a 16 image and 13-high text: the row height is
					// max(20,13)+4=24, the box sits at y+2, and the text at y+5. With a
					// right-aligned image the text moves to the left margin.
					boxRect=new Rectangle(boxX,y+(height-box)/2,box,box);
					int textX=imageAlignment==HorizontalAlignment.Right?LayoutMetric11:boxRect.Right+LayoutMetric11;
					item.textBounds=new Rectangle(textX,y+(height-textHeight)/2,textWidth,textHeight);
					item.bounds=new Rectangle(0,y,width,height);
				}
				imageRect=new Rectangle(boxRect.X+LayoutMetric11,boxRect.Y+LayoutMetric11,imw,imw);
				// With a Full border the fill and border cover the whole item. Otherwise they
				// cover only the image box.
				if(parent.itemBorderStyle==ButtonBarItemBorder.Full) rect=item.bounds;
				else rect=boxRect;
			}
			/// <summary>
			/// primary and secondary are fixed sizes per style and view. Outlook large gives the
			/// image width plus 8 and 1+2+7=10, and Outlook small gives 4 and 7. The Office styles
			/// give the image width plus 8 and 11, and Visual Studio gives 4 and 2. The image width
			/// is always read from the large image size.
			/// </summary>
			internal void GetItemDistances(ButtonBar.Group group,out int primary,out int secondary,out int indent) {
				int imw=GetImageSize(group.Parent,true);
				indent=DrawingIndent;
				switch(Style) {
					case ButtonBarStyle.OutlookXP:
					case ButtonBarStyle.Outlook:
						switch(group.View) {
							case ButtonBarView.LargeIcons:
								primary=imw+LayoutMetric09;
								secondary=LayoutMetric17+LayoutMetric11+LayoutMetric16;
								break;
							// -----------------------------------------------------------------------------
							case ButtonBarView.SmallIcons:
								primary=LayoutMetric20;
								secondary=LayoutMetric05;
								break;
							// -----------------------------------------------------------------------------
							default:
								throw new Exception("GetItemDistances not set for style '"+Style+"' view '"+group.View+"'");
						}
						break;
					// -----------------------------------------------------------------------------
					case ButtonBarStyle.OfficeXP:
					case ButtonBarStyle.Office:
						primary=imw+LayoutMetric09;
						secondary=LayoutMetric25;
						break;
					// -----------------------------------------------------------------------------
					case ButtonBarStyle.VisualStudio:
						primary=LayoutMetric20;
						secondary=LayoutMetric11;
						break;
					// -----------------------------------------------------------------------------
					default:
						throw new Exception("GetItemDistances not set for style '"+Style+"'");
				}
			}
			/// <summary>
			/// Only Visual Studio style reports its scroll arrows as always visible.
			/// </summary>
			internal bool GetScrollArrowAlwaysVisible() {
				switch(Style) {
					case ButtonBarStyle.OutlookXP:
					case ButtonBarStyle.Outlook:
					case ButtonBarStyle.OfficeXP:
					case ButtonBarStyle.Office:
						return false;
					// -----------------------------------------------------------------------------
					case ButtonBarStyle.VisualStudio:
						return true;
					// -----------------------------------------------------------------------------
					default:
						throw new Exception("GetScrollArrowAlwaysVisible not set for style '"+Style+"'");
				}
			}
			/// <summary>
			/// The clicked flag is not read. Both the normal and clicked colour pairs are returned,
			/// and the caller picks one. Visual Studio style gives transparent bottom colours.
			/// </summary>
			internal void GetScrollArrowDetail(ButtonBar parent,bool clicked,out Color normTop,out Color normBott,out Color clickTop,out Color clickBott) {
				switch(Style) {
					case ButtonBarStyle.OutlookXP:
					case ButtonBarStyle.Outlook:
					case ButtonBarStyle.OfficeXP:
					case ButtonBarStyle.Office:
						normTop=parent.groupBackColor;
						clickTop=parent.darkShadowColor;
						normBott=parent.highlightColor;
						clickBott=parent.shadowColor;
						break;
					// -----------------------------------------------------------------------------
					case ButtonBarStyle.VisualStudio:
						normTop=parent.highlightColor;
						clickTop=parent.shadowColor;
						normBott=Color.Transparent;
						clickBott=Color.Transparent;
						break;
					// -----------------------------------------------------------------------------
					default:
						throw new Exception("GetScrollArrowDetail not set for style '"+Style+"'");
				}
			}
			/// <summary>
			/// The opposite of GetScrollArrowAlwaysVisible for each listed style: true for the
			/// Office and Outlook styles, false for Visual Studio.
			/// </summary>
			internal bool GetScrollArrowOnItemArea() {
				switch(Style) {
					case ButtonBarStyle.OutlookXP:
					case ButtonBarStyle.Outlook:
					case ButtonBarStyle.OfficeXP:
					case ButtonBarStyle.Office:
						return true;
					// -----------------------------------------------------------------------------
					case ButtonBarStyle.VisualStudio:
						return false;
					// -----------------------------------------------------------------------------
					default:
						throw new Exception("GetScrollArrowOnItemArea not set for style '"+Style+"'");
				}
			}
			/// <summary>
			/// True for the Outlook and Visual Studio styles, false for the Office styles.
			/// </summary>
			internal bool ShowSingleGroup {
				get {
					switch(Style) {
						case ButtonBarStyle.OutlookXP:
						case ButtonBarStyle.Outlook:
						case ButtonBarStyle.VisualStudio:
							return true;
						// -----------------------------------------------------------------------------
						case ButtonBarStyle.OfficeXP:
						case ButtonBarStyle.Office:
							return false;
						// -----------------------------------------------------------------------------
						default:
							throw new Exception("ShowSingleGroup not set for style '"+Style+"'");
					}
				}
			}
			/// <summary>
			/// Visual Studio style is the only listed style that reports no large icons, which
			/// matches GetItemLayout treating it as small.
			/// </summary>
			internal bool SupportsLargeIcons {
				get {
					switch(Style) {
						case ButtonBarStyle.OutlookXP:
						case ButtonBarStyle.Outlook:
						case ButtonBarStyle.OfficeXP:
						case ButtonBarStyle.Office:
							return true;
						// -----------------------------------------------------------------------------
						case ButtonBarStyle.VisualStudio:
							return false;
						// -----------------------------------------------------------------------------
						default:
							throw new Exception("SupportsLargeIcons not set for style '"+Style+"'");
					}
				}
			}
			/// <summary>
			/// The Office styles report no small icons, while the Outlook and Visual Studio styles
			/// report support.
			/// </summary>
			internal bool SupportsSmallIcons {
				get {
					switch(Style) {
						case ButtonBarStyle.OutlookXP:
						case ButtonBarStyle.Outlook:
						case ButtonBarStyle.VisualStudio:
							return true;
						// -----------------------------------------------------------------------------
						case ButtonBarStyle.OfficeXP:
						case ButtonBarStyle.Office:
							return false;
						// -----------------------------------------------------------------------------
						default:
							throw new Exception("SupportsSmallIcons not set for style '"+Style+"'");
					}
				}
			}
			/// <summary>
			/// 1 for the Office and Outlook styles and 0 for Visual Studio.
			/// </summary>
			internal int PrimaryDrawingDistance {
				get {
					switch(Style) {
						case ButtonBarStyle.OutlookXP:
						case ButtonBarStyle.Outlook:
							return LayoutMetric17;
						// -----------------------------------------------------------------------------
						case ButtonBarStyle.OfficeXP:
						case ButtonBarStyle.Office:
							return LayoutMetric17;
						// -----------------------------------------------------------------------------
						case ButtonBarStyle.VisualStudio:
							return LayoutMetric04;
						// -----------------------------------------------------------------------------
						default:
							throw new Exception("Drawing distance not set for style '"+Style+"'");
					}
				}
			}
			/// <summary>
			/// 7 for the Outlook styles and 0 for the rest.
			/// </summary>
			internal int SecondaryDrawingDistance {
				get {
					switch(Style) {
						case ButtonBarStyle.OutlookXP:
						case ButtonBarStyle.Outlook:
							return LayoutMetric16;
						// -----------------------------------------------------------------------------
						case ButtonBarStyle.OfficeXP:
						case ButtonBarStyle.Office:
							return LayoutMetric04;
						// -----------------------------------------------------------------------------
						case ButtonBarStyle.VisualStudio:
							return LayoutMetric04;
						// -----------------------------------------------------------------------------
						default:
							throw new Exception("Drawing distance not set for style '"+Style+"'");
					}
				}
			}
		} // internal class ButtonBarDefaults
	}
} // namespace
