/*
 * Exposes a fixed block of 101 consecutive argument slots as named properties: one leading slot,
 * then 50 raw/adjusted pairs numbered 0 to 49. The constructor only records a starting Offset, and
 * each property indexes this.Arguments by that Offset plus a literal constant every time it is
 * read. Items groups the 50 pairs into STRUCT_ConversionEdit_Table_Entries_Item objects; it builds
 * them on first read and caches them. The layout is purely positional, so the supplier of Offset
 * must place exactly this slot sequence there for the names to line up.
 */
using System;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.ContractGeneration;

namespace VALMERIA { 
  /// <summary>
  /// Arguments comes from ContractBase rather than from this class; this class adds only the offset
  /// arithmetic and the cached Items grouping.
  /// </summary>
  public class STRUCT_ConversionEdit_Table_Entries : ContractBase {
    
    /// <summary>
    /// The offset is stored without being checked against the length of arguments, and negative
    /// values are not rejected either. A block that would run past the end is therefore not noticed
    /// here; it is noticed only when a property whose index falls outside Arguments is read.
    /// </summary>
    public STRUCT_ConversionEdit_Table_Entries(IArgument[] arguments, IEnvironment environment, Int32 offset) : base(arguments, environment) {
      this.Offset = offset;
    } 
    
    
    /// <summary>
    /// Fixed for the object's lifetime, since it has no setter and is assigned only in the
    /// constructor. Every other slot is addressed relative to it, so moving the whole block means
    /// passing a different value here. Example: with Offset 20 the block spans indices 20 through
    /// 120 of Arguments.
    /// </summary>
    public Int32 Offset { get; }
    /// <summary>
    /// The first slot of the block. It sits ahead of the pairs, is never passed into any Item, and
    /// so does not appear in Items.
    /// </summary>
    public IArgument COM_READ_START => this.Arguments[this.Offset];
    /// <summary>
    /// Pair k occupies two adjacent slots: RawValue_k at Offset + 2k + 1 and AdjustedValue_k at
    /// Offset + 2k + 2. For k = 0 that gives Offset + 1 and Offset + 2, so with Offset 20 this
    /// reads Arguments[21].
    /// </summary>
    public IArgument RawValue_0 => this.Arguments[this.Offset + 1];
    /// <summary>
    /// Always sits directly after its raw partner. Items passes the two into the Item constructor
    /// raw first, adjusted second, and keeps that order for every pair.
    /// </summary>
    public IArgument AdjustedValue_0 => this.Arguments[this.Offset + 2];
    public IArgument RawValue_1 => this.Arguments[this.Offset + 3];
    public IArgument AdjustedValue_1 => this.Arguments[this.Offset + 4];
    /// <summary>
    /// Pair 2 under the same rule: 2·2 + 1 = 5 and 2·2 + 2 = 6. Inserting any new slot between
    /// COM_READ_START and here would shift every constant below by one, so all 100 pair constants
    /// would need renumbering together.
    /// </summary>
    public IArgument RawValue_2 => this.Arguments[this.Offset + 5];
    public IArgument AdjustedValue_2 => this.Arguments[this.Offset + 6];
    public IArgument RawValue_3 => this.Arguments[this.Offset + 7];
    public IArgument AdjustedValue_3 => this.Arguments[this.Offset + 8];
    /// <summary>
    /// Pair 4 starts at +9. With Offset 0 this is Arguments[9], and AdjustedValue_4 is
    /// Arguments[10].
    /// </summary>
    public IArgument RawValue_4 => this.Arguments[this.Offset + 9];
    public IArgument AdjustedValue_4 => this.Arguments[this.Offset + 10];
    public IArgument RawValue_5 => this.Arguments[this.Offset + 11];
    public IArgument AdjustedValue_5 => this.Arguments[this.Offset + 12];
    /// <summary>
    /// An odd constant always marks a raw slot and an even one an adjusted slot; the leading slot
    /// takes +0. To find the pair from a raw constant c, use k = (c - 1) / 2; here (13 - 1) / 2 =
    /// 6.
    /// </summary>
    public IArgument RawValue_6 => this.Arguments[this.Offset + 13];
    public IArgument AdjustedValue_6 => this.Arguments[this.Offset + 14];
    public IArgument RawValue_7 => this.Arguments[this.Offset + 15];
    public IArgument AdjustedValue_7 => this.Arguments[this.Offset + 16];
    public IArgument RawValue_8 => this.Arguments[this.Offset + 17];
    /// <summary>
    /// For an even (adjusted) constant c the pair is k = c / 2 - 1; here 18 / 2 - 1 = 8, matching
    /// the name.
    /// </summary>
    public IArgument AdjustedValue_8 => this.Arguments[this.Offset + 18];
    public IArgument RawValue_9 => this.Arguments[this.Offset + 19];
    public IArgument AdjustedValue_9 => this.Arguments[this.Offset + 20];
    public IArgument RawValue_10 => this.Arguments[this.Offset + 21];
    public IArgument AdjustedValue_10 => this.Arguments[this.Offset + 22];
    public IArgument RawValue_11 => this.Arguments[this.Offset + 23];
    public IArgument AdjustedValue_11 => this.Arguments[this.Offset + 24];
    /// <summary>
    /// Pair 12 at +25 and +26. The index is recomputed on each read, so two reads of this property
    /// see whatever Arguments holds at that position at the time of each read.
    /// </summary>
    public IArgument RawValue_12 => this.Arguments[this.Offset + 25];
    public IArgument AdjustedValue_12 => this.Arguments[this.Offset + 26];
    public IArgument RawValue_13 => this.Arguments[this.Offset + 27];
    public IArgument AdjustedValue_13 => this.Arguments[this.Offset + 28];
    public IArgument RawValue_14 => this.Arguments[this.Offset + 29];
    public IArgument AdjustedValue_14 => this.Arguments[this.Offset + 30];
    /// <summary>
    /// Pair 15 at +31 and +32; with Offset 20 these are Arguments[51] and Arguments[52].
    /// </summary>
    public IArgument RawValue_15 => this.Arguments[this.Offset + 31];
    public IArgument AdjustedValue_15 => this.Arguments[this.Offset + 32];
    public IArgument RawValue_16 => this.Arguments[this.Offset + 33];
    public IArgument AdjustedValue_16 => this.Arguments[this.Offset + 34];
    public IArgument RawValue_17 => this.Arguments[this.Offset + 35];
    public IArgument AdjustedValue_17 => this.Arguments[this.Offset + 36];
    public IArgument RawValue_18 => this.Arguments[this.Offset + 37];
    public IArgument AdjustedValue_18 => this.Arguments[this.Offset + 38];
    public IArgument RawValue_19 => this.Arguments[this.Offset + 39];
    public IArgument AdjustedValue_19 => this.Arguments[this.Offset + 40];
    /// <summary>
    /// Pair 20 at +41 and +42. Pairs 0 to 20 together cover the first 43 slots of the block,
    /// counting COM_READ_START.
    /// </summary>
    public IArgument RawValue_20 => this.Arguments[this.Offset + 41];
    public IArgument AdjustedValue_20 => this.Arguments[this.Offset + 42];
    public IArgument RawValue_21 => this.Arguments[this.Offset + 43];
    public IArgument AdjustedValue_21 => this.Arguments[this.Offset + 44];
    public IArgument RawValue_22 => this.Arguments[this.Offset + 45];
    public IArgument AdjustedValue_22 => this.Arguments[this.Offset + 46];
    public IArgument RawValue_23 => this.Arguments[this.Offset + 47];
    public IArgument AdjustedValue_23 => this.Arguments[this.Offset + 48];
    public IArgument RawValue_24 => this.Arguments[this.Offset + 49];
    public IArgument AdjustedValue_24 => this.Arguments[this.Offset + 50];
    /// <summary>
    /// Pair 25 begins the second half of the pairs at +51. The 25 pairs before it fill slots +1 to
    /// +50.
    /// </summary>
    public IArgument RawValue_25 => this.Arguments[this.Offset + 51];
    public IArgument AdjustedValue_25 => this.Arguments[this.Offset + 52];
    public IArgument RawValue_26 => this.Arguments[this.Offset + 53];
    public IArgument AdjustedValue_26 => this.Arguments[this.Offset + 54];
    public IArgument RawValue_27 => this.Arguments[this.Offset + 55];
    public IArgument AdjustedValue_27 => this.Arguments[this.Offset + 56];
    /// <summary>
    /// Raw constant 57 gives k = (57 - 1) / 2 = 28, which agrees with the name; the adjusted
    /// partner follows at +58.
    /// </summary>
    public IArgument RawValue_28 => this.Arguments[this.Offset + 57];
    public IArgument AdjustedValue_28 => this.Arguments[this.Offset + 58];
    public IArgument RawValue_29 => this.Arguments[this.Offset + 59];
    public IArgument AdjustedValue_29 => this.Arguments[this.Offset + 60];
    public IArgument RawValue_30 => this.Arguments[this.Offset + 61];
    public IArgument AdjustedValue_30 => this.Arguments[this.Offset + 62];
    public IArgument RawValue_31 => this.Arguments[this.Offset + 63];
    public IArgument AdjustedValue_31 => this.Arguments[this.Offset + 64];
    /// <summary>
    /// Pair 32 at +65 and +66; with Offset 10 these are Arguments[75] and Arguments[76].
    /// </summary>
    public IArgument RawValue_32 => this.Arguments[this.Offset + 65];
    public IArgument AdjustedValue_32 => this.Arguments[this.Offset + 66];
    public IArgument RawValue_33 => this.Arguments[this.Offset + 67];
    public IArgument AdjustedValue_33 => this.Arguments[this.Offset + 68];
    public IArgument RawValue_34 => this.Arguments[this.Offset + 69];
    public IArgument AdjustedValue_34 => this.Arguments[this.Offset + 70];
    public IArgument RawValue_35 => this.Arguments[this.Offset + 71];
    public IArgument AdjustedValue_35 => this.Arguments[this.Offset + 72];
    /// <summary>
    /// Pair 36 at +73 and +74. Each property reads its own literal constant and none is derived
    /// from another, so correcting one index leaves the rest unchanged.
    /// </summary>
    public IArgument RawValue_36 => this.Arguments[this.Offset + 73];
    public IArgument AdjustedValue_36 => this.Arguments[this.Offset + 74];
    public IArgument RawValue_37 => this.Arguments[this.Offset + 75];
    public IArgument AdjustedValue_37 => this.Arguments[this.Offset + 76];
    public IArgument RawValue_38 => this.Arguments[this.Offset + 77];
    public IArgument AdjustedValue_38 => this.Arguments[this.Offset + 78];
    public IArgument RawValue_39 => this.Arguments[this.Offset + 79];
    public IArgument AdjustedValue_39 => this.Arguments[this.Offset + 80];
    /// <summary>
    /// Pair 40 at +81 and +82. Ten pairs remain after it, ending twenty slots further on at +100.
    /// </summary>
    public IArgument RawValue_40 => this.Arguments[this.Offset + 81];
    public IArgument AdjustedValue_40 => this.Arguments[this.Offset + 82];
    public IArgument RawValue_41 => this.Arguments[this.Offset + 83];
    public IArgument AdjustedValue_41 => this.Arguments[this.Offset + 84];
    public IArgument RawValue_42 => this.Arguments[this.Offset + 85];
    public IArgument AdjustedValue_42 => this.Arguments[this.Offset + 86];
    public IArgument RawValue_43 => this.Arguments[this.Offset + 87];
    public IArgument AdjustedValue_43 => this.Arguments[this.Offset + 88];
    /// <summary>
    /// Pair 44 at +89 and +90; adjusted constant 90 gives k = 90 / 2 - 1 = 44.
    /// </summary>
    public IArgument RawValue_44 => this.Arguments[this.Offset + 89];
    public IArgument AdjustedValue_44 => this.Arguments[this.Offset + 90];
    public IArgument RawValue_45 => this.Arguments[this.Offset + 91];
    public IArgument AdjustedValue_45 => this.Arguments[this.Offset + 92];
    public IArgument RawValue_46 => this.Arguments[this.Offset + 93];
    public IArgument AdjustedValue_46 => this.Arguments[this.Offset + 94];
    /// <summary>
    /// Pair 47 at +95 and +96; with Offset 5 these are Arguments[100] and Arguments[101].
    /// </summary>
    public IArgument RawValue_47 => this.Arguments[this.Offset + 95];
    public IArgument AdjustedValue_47 => this.Arguments[this.Offset + 96];
    public IArgument RawValue_48 => this.Arguments[this.Offset + 97];
    public IArgument AdjustedValue_48 => this.Arguments[this.Offset + 98];
    /// <summary>
    /// The last pair starts at +99 = 2·49 + 1.
    /// </summary>
    public IArgument RawValue_49 => this.Arguments[this.Offset + 99];
    /// <summary>
    /// This is the highest index the class reads: Offset + 100. Every property is readable only if
    /// Arguments has at least Offset + 101 elements; for example, Offset 30 needs a length of at
    /// least 131.
    /// </summary>
    public IArgument AdjustedValue_49 => this.Arguments[this.Offset + 100];

    /// <summary>
    /// Holds the cached Items array and stays null until Items is first read. Because the field is
    /// public and writable, setting it to null makes the next Items read rebuild the array.
    /// Assigning another array makes Items return that array instead.
    /// </summary>
    public STRUCT_ConversionEdit_Table_Entries_Item[] _Items = null;
    /// <summary>
    /// On first read, the right side of ?? reads all 100 pair properties in order, builds 50 Item
    /// objects with Item k at array index k, stores the array in _Items and returns it. Later reads
    /// return that same array instance, and its Items keep the IArgument values taken at build time
    /// rather than re-indexing Arguments. If any property read throws, for example because the
    /// block runs past the end of Arguments, the assignment never runs and _Items stays null. The
    /// next read then tries again from scratch.
    /// </summary>
    public STRUCT_ConversionEdit_Table_Entries_Item[] Items => this._Items ?? (this._Items = new STRUCT_ConversionEdit_Table_Entries_Item[] {
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_0, this.AdjustedValue_0),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_1, this.AdjustedValue_1),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_2, this.AdjustedValue_2),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_3, this.AdjustedValue_3),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_4, this.AdjustedValue_4),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_5, this.AdjustedValue_5),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_6, this.AdjustedValue_6),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_7, this.AdjustedValue_7),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_8, this.AdjustedValue_8),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_9, this.AdjustedValue_9),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_10, this.AdjustedValue_10),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_11, this.AdjustedValue_11),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_12, this.AdjustedValue_12),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_13, this.AdjustedValue_13),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_14, this.AdjustedValue_14),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_15, this.AdjustedValue_15),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_16, this.AdjustedValue_16),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_17, this.AdjustedValue_17),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_18, this.AdjustedValue_18),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_19, this.AdjustedValue_19),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_20, this.AdjustedValue_20),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_21, this.AdjustedValue_21),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_22, this.AdjustedValue_22),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_23, this.AdjustedValue_23),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_24, this.AdjustedValue_24),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_25, this.AdjustedValue_25),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_26, this.AdjustedValue_26),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_27, this.AdjustedValue_27),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_28, this.AdjustedValue_28),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_29, this.AdjustedValue_29),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_30, this.AdjustedValue_30),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_31, this.AdjustedValue_31),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_32, this.AdjustedValue_32),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_33, this.AdjustedValue_33),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_34, this.AdjustedValue_34),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_35, this.AdjustedValue_35),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_36, this.AdjustedValue_36),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_37, this.AdjustedValue_37),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_38, this.AdjustedValue_38),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_39, this.AdjustedValue_39),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_40, this.AdjustedValue_40),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_41, this.AdjustedValue_41),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_42, this.AdjustedValue_42),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_43, this.AdjustedValue_43),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_44, this.AdjustedValue_44),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_45, this.AdjustedValue_45),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_46, this.AdjustedValue_46),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_47, this.AdjustedValue_47),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_48, this.AdjustedValue_48),
                                                                                                                                               new STRUCT_ConversionEdit_Table_Entries_Item(
                                                                                                                                                  this.RawValue_49, this.AdjustedValue_49)
                                                                                                                                             });
  }
}
