/*
 * Keeps a model's service cases, user-built custom factored combinations and building-code
 * generated combinations in step, and turns them into the factored section loads used for
 * analysis. Service cases are the source of truth: adding, modifying or removing a case, or adding
 * a load, calls RegenerateCombinations. That method rebuilds the code combinations from the active
 * codes and the live-load reduction factors, gives them unique names, records them in the Change
 * and refreshes one cached list of code combinations followed by custom ones. Edits to custom
 * combinations only refresh that cache. Failures are reported through change.ErrorMsg, and most
 * methods stop at the first error. Write and Read must keep the same field order, and DeepClone
 * depends on that round trip.
 */
namespace IXRARIX.ConcreteSection.Data.Loads.Manager {
  using System;
  using System.IO;
  using System.Collections.Generic;
  using System.Linq;
  using IXRARIX.Data;
  using IXRARIX.Data.Load;
  using IXRARIX.Data.Management;
  using IXRARIX.ConcreteSection.Data.Analysis;
  using IXRARIX.Core.Utility;
  /// <remarks>This class interfaces between the gui classes and the data classes.  It maintains the lifecycle of the load objects.
  /// Things like dealing with super-impsition and splitting cases.  Service cases are stored here.</remarks>
  public class LoadManager : IReadonlyLoadManager {
    #region Data members

    /// <summary>
    /// Service cases; each holds at most one Load, and every custom or code combination refers to
    /// these cases.
    /// </summary>
    private readonly ServiceCaseCollection mServiceCases;
    /// <summary>
    /// Generates code combinations from the active building codes; the factory lambda creates
    /// FactoredCombination objects, which is what the casts in Read and RebuildCombinationCache
    /// expect.
    /// </summary>
    private readonly BuildingCodeManager<ServiceCase> mCodeManager;
    private readonly Criteria mCriteria;
    /// <summary>
    /// User-built combinations; InternalAdd sets their CodeName to "Custom" and IsAutoGenerated to
    /// false.
    /// </summary>
    private readonly FactoredCombinationCollection mCustomCombinations;
    /// <summary>
    /// Exposed as FactoredCombinations; it has to be rebuilt whenever either the code or the custom
    /// combinations change, or it goes stale.
    /// </summary>
    private readonly List<FactoredCombination> mCachedCombinations;
    /// <summary>
    /// Handed to the code manager on activation, enabling and regeneration; Read replaces the list,
    /// so the field is not readonly.
    /// </summary>
    private List<double> mLiveLoadReductionFactors;

    #endregion

    #region constructors

    /// <summary>
    /// When beingCloned is true, the default cases and the default code activation are skipped,
    /// because Read is expected to supply that state.
    /// </summary>
    public LoadManager(Criteria criteria, Change change,bool beingCloned) {
      Debugging.AssertObject(criteria,"criteria sent to LoadManager ctor");
      Debugging.AssertObject(change,"change sent to LoadManager ctor");

      mCodeManager = new BuildingCodeManager<ServiceCase>(criteria, () => new IXRARIX.Data.Load.FactoredCombination(), true);

      mCriteria = criteria;
      mServiceCases = new ServiceCaseCollection();
      mCustomCombinations = new FactoredCombinationCollection();
      mCachedCombinations = new List<FactoredCombination>();

      mLiveLoadReductionFactors = new List<double>();

      if (!beingCloned) {
        CreateDefaultServiceCases(change);
        // Has to run after CreateDefaultServiceCases so that the strength code combinations are
        // built against the default cases.
        mCodeManager.ActivateCode("ASCE 7-16 LRFD", IXRARIX.Data.Load.CombinationType.Strength, mServiceCases, mLiveLoadReductionFactors);
      }

      // Runs on both paths so that the Change and the combination cache hold the generated code
      // combinations.
      RegenerateCombinations(change);
    }

    /// <summary>Use this rather than copy ctor for LoadManager</summary>
    /// <remarks>The copy ctor doesn't deal with sym references very well becauase the objects aren't yet indexed yet,
    /// and you can't reindex without undo reference being the same</remarks>
    public LoadManager DeepClone(IXRARIX.Core.Interfaces.IReadReference project, Criteria criteria, IXRARIX.ConcreteSection.Data.IReadonlyModel model) {
      // borrow the file IO stuff to do it.   33% sure this is faster than using reflection
      LoadManager clone = null;
      // Copies by serialising this manager into memory and reading it back into a new manager, so
      // the clone carries exactly the state that Write stores.
      using (MemoryStream stream = new MemoryStream()) {
        BinaryWriter writer = new BinaryWriter(stream);
        Write(writer);

        // Rewinds to the start; otherwise the reader would begin at the end of what was just
        // written.
        stream.Seek(0, SeekOrigin.Begin);
        BinaryReader reader = new BinaryReader(stream);
        // The clone's constructor records into a throwaway Change, not one owned by the caller.
        clone = new LoadManager(criteria, new Change(ChangeType.Data), true);
        project.SetObject(criteria);

        clone.Read(reader, project);
      }

      return clone;
    }

    #endregion

    #region Save/Load

    /// <summary>
    /// Layout: version, service cases, a custom combination count and the combinations, the code
    /// manager, a short count and the reduction factors, then the version again; Read consumes
    /// exactly this order.
    /// </summary>
    public void Write(BinaryWriter stream) {
      stream.Write(20171024); // version
      mServiceCases.Write(stream);

      // write custom combos
      stream.Write(mCustomCombinations.Count);
      foreach (FactoredCombination fc in mCustomCombinations) {
        fc.Write(stream);
      }

      // write codes - note we assume custom as default in read (for versioning) so force true or we won't read right
      mCodeManager.Write(stream, true);

      // The count is written as a 16-bit short to match the ReadInt16 in Read.
      stream.Write((short)mLiveLoadReductionFactors.Count());
      foreach (double lrf in mLiveLoadReductionFactors) {
        stream.Write(lrf);
      }

      // The trailing version lets DoubleCheckVersion in Read confirm that the stream was consumed
      // in step.
      stream.Write(20171024); // version
    }

    public void Read(BinaryReader stream, IXRARIX.Core.Interfaces.IReadReference project) {
      int version = IXRARIX.Core.Interfaces.ReadFile.CheckVersion(stream, "LoadManager", 20171024);

      mServiceCases.Read(stream, project);

      // Files older than 20171024 hold an extra Int32 after the service cases; it is read and
      // discarded to keep the stream aligned.
      if (version < 20171024) {
        int notUsed = stream.ReadInt32();
      }

      // Both lists are cleared so that Read replaces their contents instead of appending to them.
      mCachedCombinations.Clear();
      mCustomCombinations.Clear();

      int count = stream.ReadInt32();
      for (int i = 0; i < count; i++) {
        FactoredCombination item = new FactoredCombination();
        item.Read(stream, project);
        project.SetObject(item);
        mCachedCombinations.Add(item);
        // On this path the cache holds custom combinations first, then converted ones, then code
        // ones, until the next RebuildCombinationCache puts code combinations first.
        mCustomCombinations.Add(item);  // because custom "always" stored as custom
      }

      // read codes
      List<BaseFactoredCombination<ServiceCase>> converted;
      // The out list holds combinations whose building code is not in the current list; they are
      // rebuilt below as custom combinations.
      mCodeManager.Read(stream, project, out converted);

      foreach (BaseFactoredCombination<ServiceCase> cc in converted) {
        // The code name gets " (Custom)" appended, and each case and factor pair is copied across.
        IXRARIX.Data.Load.FactoredCombination customCombo = new IXRARIX.Data.Load.FactoredCombination(cc.Name, cc.CodeName + " (Custom)", cc.CombinationType, false, cc.IncludeInAnalysis);
        foreach (KeyValuePair<ServiceCase, double> kvp in cc.CasesAndFactors) {
          customCombo.AddServiceCase(kvp.Key, kvp.Value);
        }
        // Keeps the original ID so that anything referring to the converted combination still
        // matches it.
        customCombo.PrivateProjectSetID(cc.ID);
        project.SetObject(customCombo);
        mCustomCombinations.Add(customCombo);
        mCachedCombinations.Add(customCombo);
      }

      // A single warning is raised no matter how many combinations were converted.
      if (converted.Any()) {
        project.SetWarning("A building code set was not found in the current list.  The cases have been converted to custom factored cases.");
      }

      // read building codes
      foreach (var icc in mCodeManager.CodeCombinations) {
        // The cast relies on the factory lambda given to the code manager in the constructor.
        IXRARIX.Data.Load.FactoredCombination fcc = icc as IXRARIX.Data.Load.FactoredCombination;
        Debugging.AssertObject(fcc, "code manager made unknown combo type");
        project.SetObject(fcc);
        mCachedCombinations.Add(fcc);
      }

      // The count is read as Int16, matching the short written by Write.
      mLiveLoadReductionFactors = new List<double>();
      int numFilters = stream.ReadInt16();
      for (int i = 0; i < numFilters; i++) {
        double newLRF = stream.ReadDouble();
        mLiveLoadReductionFactors.Add(newLRF);
      }

      IXRARIX.Core.Interfaces.ReadFile.DoubleCheckVersion(stream, version);
    }

    /// <summary>
    /// Registers every service case, custom combination, code combination and load in a new
    /// ReadReference.
    /// </summary>
    public ReadReference BuildReadReference() {
      var items = mServiceCases.Concat<BaseData>(mCustomCombinations).Concat(mCodeManager.CodeCombinations).Concat(AllLoads);

      var refs = new ReadReference();
      foreach (BaseData item in items) {
        refs.SetObject(item);
      }

      return refs;
    }

    #endregion
    #region ServicCase

    public IReadOnlyList<ServiceCase> ServiceCases { get { return mServiceCases; } }
    /// <summary>
    /// The name must be unique among all names, generated ones included; on a clash the case is not
    /// added. Combinations are not regenerated here.
    /// </summary>
    public void Add(ServiceCase sc, Change change) {
      ValidateAddedName(sc.Name, change);
      if (change.ErrorMsg == null) {
        mServiceCases.Add(sc, change);
      }
    }

    public void Remove(ServiceCase toRemove, Change change) {
      Remove(new List<ServiceCase> { toRemove }, change);
    }

    /// <summary>
    /// For each case in turn: custom combinations that use it are edited to drop it, or deleted
    /// when nothing remains; then the case is removed, its load leaves the Change, and the code
    /// combinations are regenerated. Example: removing L turns 1.2D+1.6L into 1.2D, while a
    /// combination of L alone is deleted.
    /// </summary>
    public void Remove(IEnumerable<ServiceCase> toRemoveList, Change change) {
      foreach (ServiceCase toRemove in toRemoveList) {
        ModificationSet<FactoredCombination> toModify = new ModificationSet<FactoredCombination>();
        List<FactoredCombination> toDelete = new List<FactoredCombination>();
        foreach (FactoredCombination customCombo in mCustomCombinations.Where(c => c.ContainsServiceCase(toRemove))) {
          // The removal is done on a copy, so the original stays unchanged until Modify applies
          // the pair.
          FactoredCombination clone = new FactoredCombination(customCombo);
          clone.RemoveServiceCase(toRemove);
          if (clone.CasesAndFactors.Any()) {
            toModify.Add(new ModificationPair<FactoredCombination>(customCombo, clone)); // has remaining combos
          } else {
            toDelete.Add(customCombo); // no load, so remove combo too
          }
        }

        if (toModify.Any()) {
          Modify(toModify, change);
        }

        if (change.ErrorMsg != null) {
          return;
        }

        if (toDelete.Any()) {
          Delete(toDelete, change);
        }

        if (change.ErrorMsg != null) {
          return;
        }

        // Only when the collection reports the case as removed is its load taken out of the Change
        // and the combinations regenerated.
        if (mServiceCases.Remove(toRemove, change)) {
          if (change.ErrorMsg == null) {
            if (!toRemove.IsEmpty) { // every case should have a load, but add test just in case (3:37 PM Tuesday, July 14, 2015)
              change.Remove(toRemove.Load);
            }

            RegenerateCombinations(change);
          }
        }

        if (change.ErrorMsg != null) {
          return;
        }
      }
    }

    /// <summary>
    /// The name is validated only when it differs from the old one under NameComparer, so keeping
    /// the same name does not clash with itself.
    /// </summary>
    public void Modify(ServiceCase original, ServiceCase template, Change change) {
      // ServiceCaseCollection.Modify also rejects a change to IsUserDefined, by setting ErrorMsg.
      Debugging.AssertCondition(original.IsUserDefined == template.IsUserDefined, "can not change userdefined");
      string originalName = original.Name;
      ValidateChangedName(originalName, template.Name, change);

      if (change.ErrorMsg == null) {
        mServiceCases.Modify(original, template, change);
        if (change.ErrorMsg == null) {
          RegenerateCombinations(change);
        }
      }
    }

    /// <summary>
    /// Adds one case for each LoadSource from Dead_Loads to LastLoadSource by stepping the enum,
    /// named from the short source name, with a number only when needed. It stops at the first
    /// failed add.
    /// </summary>
    private void CreateDefaultServiceCases(Change change) {
      for (LoadSource ls = LoadSource.Dead_Loads; ls <= LoadUtilities.LastLoadSource; ++ls) {
        var sc = new ServiceCase(NextName(LoadUtilities.LoadSourceNameShort(ls), false), ls, false);
        Add(sc, change);
        if (change.ErrorMsg != null) {
          return;
        }
      }
    }

    #endregion
    #region Combination

    /// <summary>This may stale until you call reload because of edits without undo.</summary>
    public void OnLoadDelete(Change change) {
      // Deleting a load changes what the service cases carry, so the code combinations are
      // rebuilt.
      RegenerateCombinations(change);
    }

    /// <summary>Warning: combos stored as custom combinations may change on reload because of the edits without undo</summary>
    public IEnumerable<FactoredCombination> FactoredCombinations { get { return mCachedCombinations; } }

    /// <summary>
    /// The cache is rebuilt only if the add succeeded.
    /// </summary>
    public void AddCustomCombination(FactoredCombination customCombo, Change change) {
      InternalAdd(customCombo, change);
      if (change.ErrorMsg == null) {
        RebuildCombinationCache();
      }
    }

    /// <summary>
    /// Adds each combination in turn; the cache is rebuilt once at the end, and only when every add
    /// succeeded.
    /// </summary>
    public void AddCustomCombinations(IEnumerable<FactoredCombination> combos, Change change) {
      foreach (FactoredCombination customCombo in combos) {
        InternalAdd(customCombo, change);
        if (change.ErrorMsg != null) {
          return;
        }
      }

      RebuildCombinationCache();
    }

    /// <summary>
    /// Adds copies of the given combinations as custom ones and leaves the originals untouched.
    /// Each name gets " (custom)" and is made unique against existing names; for example "1.4D"
    /// becomes "1.4D (custom)", or a numbered form if that name is taken.
    /// </summary>
    public void ConvertToCustom(IEnumerable<FactoredCombination> cases, Change change) {
      List<FactoredCombination> toConvert = new List<FactoredCombination>();
      foreach (var fc in cases) {
        FactoredCombination converted = new FactoredCombination(fc);
        converted.Name = NextName(fc.Name + " (custom)", false);
        converted.CodeName = "Custom";
        converted.IsAutoGenerated = false;
        toConvert.Add(converted);
      }

      AddCustomCombinations(toConvert, change);
    }

    /// <summary>
    /// Each inner list becomes one combination named from its first tuple's Item1, so every inner
    /// list needs at least one entry. Combinations left with no cases after filtering are skipped.
    /// </summary>
    public void Add(List<List<Tuple<string, ServiceCase, double>>> combinations, Change change) {
      List<IXRARIX.Data.Load.FactoredCombination> toAdd = new List<IXRARIX.Data.Load.FactoredCombination>();

      foreach (List<Tuple<string, ServiceCase, double>> combination in combinations) {
        IXRARIX.Data.Load.FactoredCombination custom = MakeCustomCombo(combination[0].Item1, combination.Select(p => Tuple.Create<ServiceCase, double>(p.Item2, p.Item3)));
        if (custom.CasesAndFactors.Any()) {
          toAdd.Add(custom);
        }
      }

      AddCustomCombinations(toAdd, change);
    }

    private IXRARIX.Data.Load.FactoredCombination MakeCustomCombo(string caseName, IEnumerable<Tuple<ServiceCase, double>> casesAndFactors) {
      IXRARIX.Data.Load.FactoredCombination ret = new IXRARIX.Data.Load.FactoredCombination(caseName, "Custom", CombinationType.NoDesign, false, true);
      foreach (var pair in casesAndFactors) {
        // Entries with a null case or a zero factor are dropped; for example ("C1", D, 1.2) and
        // ("C1", L, 0) give a C1 holding only 1.2·D.
        if (pair.Item1 != null && !Core.Utility.DoubleUtility.IsZero(pair.Item2)) {
          ret.AddServiceCase(pair.Item1, pair.Item2);
        }
      }

      return ret;
    }

    /// <summary>
    /// This marks the passed object itself as custom before validating it, so a combination that
    /// fails the name check has still been altered.
    /// </summary>
    private void InternalAdd(IXRARIX.Data.Load.FactoredCombination customCombo, Change change) {
      customCombo.CodeName = "Custom";
      customCombo.IsAutoGenerated = false;
      EnforceServiceCases(customCombo);
      ValidateAddedName(customCombo.Name, change);
      if (change.ErrorMsg == null) {
        mCustomCombinations.Add(customCombo, change);
      }
    }

    public void Modify(ModificationSet<FactoredCombination> cases, Change change) {
      foreach (var pair in cases) {
        EnforceServiceCases(pair.Template);
      }

      // Each new name is checked against the names currently stored, not against the other
      // templates in the same set.
      foreach (Tuple<string, string> pair in cases.Select(p => Tuple.Create(p.Original.Name, p.Template.Name)).ToList()) {
        ValidateChangedName(pair.Item1, pair.Item2, change);
        if (change.ErrorMsg != null) {
          return;
        }
      }

      mCustomCombinations.Modify(cases, change);
      if (change.ErrorMsg == null) {
        RebuildCombinationCache();
      }
    }

    public void Modify(FactoredCombination original, IXRARIX.Data.Load.FactoredCombination template, Change change) {
      EnforceServiceCases(template);
      string originalName = original.Name;
      ValidateChangedName(originalName, template.Name, change);

      if (change.ErrorMsg == null) {
        mCustomCombinations.Modify(original, template, change);
        if (change.ErrorMsg == null) {
          RebuildCombinationCache();
        }
      }
    }

    /// <summary>
    /// Stops at the first failed removal without rebuilding the cache.
    /// </summary>
    public void Delete(IEnumerable<FactoredCombination> cases, Change change) {
      foreach (var fc in cases) {
        mCustomCombinations.Remove(fc, change);
        if (change.ErrorMsg != null) {
          return;
        }
      }

      RebuildCombinationCache();
    }

    private void EnforceServiceCases(IXRARIX.Data.Load.FactoredCombination customCombo) {
      // Only a debug assertion; it does not set ErrorMsg.
      Debugging.AssertCondition(customCombo.CasesAndFactors.All(c => mServiceCases.Contains(c.Key)), "custom combo with reference to unknown service case?");
    }

    /// <summary>
    /// The old code combinations are withdrawn from the Change, regenerated, renamed and added
    /// back, and the cache is then rebuilt.
    /// </summary>
    private void RegenerateCombinations(Change change) {
      change.RemoveRange(mCodeManager.CodeCombinations);
      mCodeManager.RegenerateBuildingCodeEquations(mServiceCases, mLiveLoadReductionFactors);
      // Seeded with service case and custom names only, because the generated combinations are the
      // ones being named; each new name is added so that two generated combinations cannot collide
      // either.
      NameComparer hash = new NameComparer(GetNames(false), true);
      foreach (IXRARIX.Data.Load.BaseFactoredCombination<ServiceCase> equ in mCodeManager.CodeCombinations) {
        // add a unique number at the end how long it takes
        equ.Name = NameGenerator.Generate(equ.Name, equ.Name + " ({0})", s => !hash.Contains(s, true), 1);
        hash.Add(equ.Name, true);
        change.Add(equ);
      }

      RebuildCombinationCache();
    }

    /// <summary>
    /// Order is code combinations first, then custom ones, which is the order FactoredCombinations
    /// and FactoredLoads return.
    /// </summary>
    private void RebuildCombinationCache() {
      mCachedCombinations.Clear();

      // make sure we take IDs from database
      foreach (IXRARIX.Data.Load.BaseFactoredCombination<ServiceCase> c in mCodeManager.CodeCombinations) {
        IXRARIX.Data.Load.FactoredCombination combo = c as IXRARIX.Data.Load.FactoredCombination;
        Debugging.AssertObject(combo, "realCombo in FactoredCombinations");
        mCachedCombinations.Add(combo);
      }

      mCachedCombinations.AddRange(mCustomCombinations);
    }

    public IEnumerable<string> BuildingCodeNames { get { return mCodeManager.BuildingCodeNames; } }

    public bool IsCodeEnabled(string codeName) {
      return mCodeManager.IsBuildingCodeEnabled(codeName);
    }

    /// <summary>
    /// Criteria feed the code manager, so a change to them can change the generated combinations.
    /// </summary>
    public void OnCriteriaModified(Change change) {
      RegenerateCombinations(change);
    }

    /// <summary>
    /// Disabled codes have their combinations, matched by CodeName, removed from the Change, and
    /// newly enabled codes have theirs added. A full regeneration then renames the combinations and
    /// rebuilds the cache.
    /// </summary>
    public void ModifyActiveBldgCodes(IEnumerable<string> toEnable, IEnumerable<string> toDisable, Change change) {
      foreach (string code in toDisable) {
        if (IsCodeEnabled(code)) {
          mCodeManager.DisableBuildingCode(code);
          change.RemoveRange(FactoredCombinations.Where(equ => equ.CodeName == code));
        }
      }

      foreach (string code in toEnable) {
        if (!IsCodeEnabled(code)) {
          mCodeManager.EnableBuildingCode(code, mServiceCases, mLiveLoadReductionFactors);
          change.AddRange(mCodeManager.CodeCombinations.Where(equ => equ.CodeName == code));
        }
      }

      RegenerateCombinations(change);
    }

    public void ShowCombinationEditor(Change change) {
      // Regenerates only when the editor returns true.
      if (BuildingCodes.ShowCombinationEditor()) {
        RegenerateCombinations(change);
      }
    }
    #endregion

    #region colloboration

    /// <summary>
    /// Builds one load for each combination marked IncludeInAnalysis and drops any whose axial
    /// force and both moments are all zero.
    /// </summary>
    public IReadOnlyList<SectionLoad> FactoredLoads {
      get {
        return FactoredCombinations.Where(c => c.IncludeInAnalysis).Select(BuildLoad).Where(NotZero).ToList();
      }
    }

    /// <summary>
    /// Sums factor × case load for each component. Example: D has axial 100 and L has axial 50, so
    /// 1.2D+1.6L gives P = 120 + 80 = 200. Cases with a zero factor or no load add nothing.
    /// </summary>
    private static SectionLoad BuildLoad(IXRARIX.Data.Load.FactoredCombination combo) {
      double p = 0.0, mx = 0.0, my = 0.0;

      foreach (KeyValuePair<ServiceCase, double> pair in combo.CasesAndFactors) {
        double multiplier = pair.Value;
        if (!DoubleUtility.IsZero(multiplier)) {
          ServiceCase service = pair.Key;
          if (service.Load != null) {
            p += multiplier * service.Load.Axial;
            mx += multiplier * service.Load.Mx;
            my += multiplier * service.Load.My;
          }
        }
      }

      return new SectionLoad(p, mx, my, combo.ID, combo.Name, combo.EffectiveEquation);
    }

    private static bool NotZero(SectionLoad load) {
      // A load is kept when any one of P, MX or MY is nonzero.
      return DoubleUtility.NotZero(load.P) || DoubleUtility.NotZero(load.MX) || DoubleUtility.NotZero(load.MY);
    }

    public void AddAllSelectableObjects(List<BaseData> all) {
      all.AddRange(AllLoads);
    }

    public IEnumerable<Load> SelectedLoads {
      get {
        return from l in AllLoads where l.IsSelected select l;
      }
    }

    public IEnumerable<Load> AllLoads {
      get {
        // Service cases without a load are skipped.
        return from sc in mServiceCases select sc.Load into l where l != null select l;
      }
    }
    #endregion

    #region Names

    /// <summary>Gets the next unique name for any case</summary>
    public string NextCaseName<T>() where T : BaseData {
      // Always appends a number to the type's prefix, checking against every name, generated ones
      // included.
      return NextName(Prefix<T>(), true);
    }

    private string NextName(string baseName, bool alwaysAddNumber) {
      return NextName(baseName, alwaysAddNumber, GetNames(true));
    }

    private string NextName(string baseName, bool alwaysAddNumber, IEnumerable<string> existingNames) {
      return NameGenerator.Generate(baseName, existingNames, true, alwaysAddNumber);
    }

    /// <summary>
    /// Only ServiceCase and FactoredCombination are supported; any other type throws.
    /// </summary>
    private string Prefix<T>() where T : BaseData {
      if (typeof(T) == typeof(ServiceCase)) {
        return mServiceCases.NamePrefix;
      }

      if (typeof(T) == typeof(FactoredCombination)) {
        return mCustomCombinations.NamePrefix;
      }

      throw new IXRARIXException("Add new case type?");
    }

    /// <summary>Validates some name change in add/modify of data object</summary>
    private void ValidateAddedName(string addedName, Change change) {
      // Because ?? short-circuits, the check runs only when there is no earlier error, and an
      // earlier error is kept.
      change.ErrorMsg = change.ErrorMsg ?? ValidateAddedName(addedName);
    }

    /// <summary>Validates some name change in add/modify of data object</summary>
    private void ValidateChangedName(string oldName, string newName, Change change) {
      change.ErrorMsg = change.ErrorMsg ?? ValidateChangedName(oldName, newName);
    }

    /// <summary>Validates some name change in add/modify of data object</summary>
    private string ValidateChangedName(string oldName, string newName) {
      // A rename that NameComparer treats as equal to the old name is accepted without a duplicate
      // check.
      if (!NameComparer.AreEqual(oldName, newName, true, false)) {
        return ValidateAddedName(newName);
      } else {
        return null;
      }
    }

    /// <summary>Validate new name (for both add and modify)</summary>
    private string ValidateAddedName(string name) {
      // Checked against service cases, code combinations and custom combinations.
      return NameComparer.WouldDuplicate(GetNames(true), name, true, false) ? "Names must be unique." : null;
    }

    /// <summary>
    /// RegenerateCombinations passes false because the generated names are being reassigned; name
    /// validation passes true.
    /// </summary>
    private List<string> GetNames(bool includedGenerated) {
      List<BaseData> data = new List<BaseData>();
      data.AddRange(mServiceCases);
      if (includedGenerated) {
        data.AddRange(mCodeManager.CodeCombinations);
      }

      data.AddRange(mCustomCombinations);
      return data.Select(d => d.Name).ToList();
    }
    #endregion

    #region Misc

    /// <summary>List any input problems</summary>
    public IEnumerable<string> Problems() {
      // Lists every cached combination that has no nonzero factor, including a combination with no
      // cases at all.
      List<string> problems = new List<string>();
      foreach (var c in FactoredCombinations) {
        bool hasLoad = false;
        foreach (var kvp in c.CasesAndFactors) {
          if (!DoubleUtility.IsZero(kvp.Value)) {
            hasLoad = true;
          }
        }

        if (!hasLoad) {
          problems.Add("Case " + c.Name + " has no cases with load factors that are not zero.  Remove them.");
        }
      }

      return problems;
    }

    /// <summary>
    /// The case must belong to this manager; the combinations are regenerated only if the add
    /// succeeded.
    /// </summary>
    public void AddLoad(Load load, ServiceCase sc, Change change) {
      Debugging.AssertCondition(mServiceCases.Contains(sc), "can't add load to unknown case");
      sc.AddLoad(load, change);
      if (change.ErrorMsg == null) {
        RegenerateCombinations(change);
      }
    }

    /// <summary>Modify a load</summary>
    public void ModifyLoad(Load original, Load template, Change change) {
      // The load's parent case must belong to this manager. Unlike AddLoad, this does not
      // regenerate the combinations.
      ServiceCase sc = original.Parent;
      Debugging.AssertObject(sc, "service case needed for ModifyLoad");
      Debugging.AssertCondition(mServiceCases.Contains(sc), "can't modify load in unknown case.");
      sc.ModifyLoad(original, template, change);
    }

    public void ModifyLoads(ModificationSet<Load> loads, Change change) {
      foreach (ModificationPair<Load> pair in loads) {
        ModifyLoad(pair.Original, pair.Template, change);
        if (change.ErrorMsg != null) {
          return;
        }
      }
    }
    /// <summary>
    /// Superimposes: a target case that already has a load gets toCopy's components added, so axial
    /// 10 plus 5 gives 15, and wasSuperimposed becomes true. A case without a load gets a copy
    /// parented to it. A null toCopy does nothing, and processing stops at the first error.
    /// </summary>
    public void CopyLoadsToOtherCases(Load toCopy, IEnumerable<ServiceCase> toCases, Change change, out bool wasSuperimposed) {
      Debugging.AssertObject(toCases, "toCases sent to LoadManager.CopyLoadsToOtherCases");
      wasSuperimposed = false;
      if (toCopy == null) {
        return;
      }

      foreach (ServiceCase sc in toCases) {
        if (sc.Load != null) {
          Load superimpAdd = new Load(sc.Load);
          superimpAdd.Axial += toCopy.Axial;
          superimpAdd.Mx += toCopy.Mx;
          superimpAdd.My += toCopy.My;
          ModifyLoad(sc.Load, superimpAdd, change);
          wasSuperimposed = true;
        } else {
          Load newOnCase = new Load(toCopy);
          newOnCase.Parent = sc;
          AddLoad(newOnCase, sc, change);
        }

        if (change.HasError) {
          return;
        }
      }
    }
    #endregion

    #region CaseCollection

    /// <summary>This collection warns for FactoredCombination modifications that switch between custom and auto-generated</summary>
    private class FactoredCombinationCollection : CaseCollection<IXRARIX.Data.Load.FactoredCombination> {
      /// <summary>
      /// Passes "Custom Combination" as the prefix and "Factored Combination" as the name to
      /// CaseCollection.
      /// </summary>
      public FactoredCombinationCollection()
        : base("Custom Combination", "Factored Combination") {
      }

      public override void Modify(IXRARIX.Data.Load.FactoredCombination original, IXRARIX.Data.Load.FactoredCombination template, Change change) {
        if (ValidateCustom(original, template, change)) {
          base.Modify(original, template, change);
        }
      }

      public override void Modify(ModificationSet<IXRARIX.Data.Load.FactoredCombination> data, Change change) {
        // All short-circuits, so checking stops at the first rejected pair, and nothing is
        // modified unless every pair passes.
        if (data.All(d => ValidateCustom(d.Original, d.Template, change))) {
          base.Modify(data, change);
        }
      }

      /// <summary>
      /// Together the two checks let only a custom combination be replaced by a custom template.
      /// </summary>
      private static bool ValidateCustom(IXRARIX.Data.Load.FactoredCombination original, IXRARIX.Data.Load.FactoredCombination template, Change change) {
        Debugging.AssertObject(original, "original sent to FactoredCombinationCollection.Modify");
        Debugging.AssertObject(template, "template sent to FactoredCombinationCollection.Modify");
        if (original.IsAutoGenerated != template.IsAutoGenerated) {
          change.ErrorMsg = "Factored combinations cases can't change from autogenerated to custom (or vice versa).";
          return false;
        }

        if (template.IsAutoGenerated) {
          change.ErrorMsg = "Only custom factored combinations can be modified.";
          return false;
        }

        return true;
      }
    }

    /// <summary>
    /// Keeps a default name prefix; Validate always returns null, so no per-pair rule is added at
    /// this level.
    /// </summary>
    private class CaseCollection<T> : ManagingCollection<T>, IManagingCollection where T : BaseData, new() {
      private readonly string mDefaultPrefix;
      public CaseCollection(string name)
        : base(name) {
        mDefaultPrefix = name;
      }

      /// <summary>
      /// Lets subclasses give a prefix that differs from the collection name.
      /// </summary>
      protected CaseCollection(string prefix, string name)
        : base(name) {
        mDefaultPrefix = prefix;
      }

      protected override string DefaultPrefix { get { return mDefaultPrefix; } }

      protected override string Validate(T iObject, T jObject) {
        return null;
      }
    }

    private class ServiceCaseCollection : CaseCollection<ServiceCase> {
      public ServiceCaseCollection()
        : base("Service Case", "Service Case") {
      }

      public override void Modify(ServiceCase original, ServiceCase template, Change change) {
        if (CheckTypeChange(original, template, change)) {
          base.Modify(original, template, change);
        }
      }

      public override void Modify(ModificationSet<ServiceCase> data, Change change) {
        // As with combinations, the first failing pair stops the check, and nothing is modified
        // unless every pair passes.
        if (data.All(d => CheckTypeChange(d.Original, d.Template, change))) {
          base.Modify(data, change);
        }
      }

      /// <summary>
      /// The only rule is that IsUserDefined must not change between original and template.
      /// </summary>
      private bool CheckTypeChange(ServiceCase original, ServiceCase template, Change change) {
        Debugging.AssertObject(original, "original sent to ServiceCaseCollection.Modify");
        Debugging.AssertObject(template, "template sent to ServiceCaseCollection.Modify");
        if (original.IsUserDefined != template.IsUserDefined) {
          change.ErrorMsg = "Service cases can't change from user defined to custom (or vice versa).";
          return false;
        }

        return true;
      }
    }
    #endregion
  }
}
