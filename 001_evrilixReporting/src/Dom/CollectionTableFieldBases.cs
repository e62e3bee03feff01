using System.CodeDom;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Contains all elements of type <see cref="TableField"/>.
	/// </summary>
	public class CollectionTableFieldBases : DomCollectionBase<TableField>
	{
		internal CollectionTableFieldBases() : base() { }

		internal CollectionTableFieldBases(DomItem item) : base(item) { }

		protected override void InitializeInternalList(DomCollectionBase<TableField> source)
		{
			for (int i = 0; i < source.Count; i++)
			{
				string s = source.GetItem(i).InternalObjectType;
				DomItem item = NewItem(i, s);

				if (s == "InputObject")
				{
					TableInputFieldBase inputFieldSource = source.GetItem(i) as TableInputFieldBase;

					if (inputFieldSource != null)
						item.SetProperty("InputObjectType", inputFieldSource.InputObjectType);
				}
			}
		}

		internal override void InitializeList()
		{
			Clear();

			if (DomItem.IsGhostMode)
			{
				for (int i = 0; i < DomItem.GhostModeCollectionMap.Count; i++)
				{
					TableField item = new TableField(string.Empty, DomItem.GhostModeCollectionMap[i]);

					switch (item.ObjectType)
					{
						case "Text":
							item = new TableFieldText(DomItem.GhostModeCollectionMap[i]);
							break;
						case "SubTableList":
							item = new TableFieldTable(DomItem.GhostModeCollectionMap[i]);
							break;
						case "RTFText":
							item = new TableFieldRtf(DomItem.GhostModeCollectionMap[i]);
							break;
						case "Drawing":
							item = new TableFieldDrawing(DomItem.GhostModeCollectionMap[i]);
							break;
						case "Barcode":
							item = new TableFieldBarcode(DomItem.GhostModeCollectionMap[i]);
							break;
						case "Chart":
							item = new TableFieldChart(DomItem.GhostModeCollectionMap[i]);
							break;
						case "LLX":
							switch (item.ObjectTypeLLX)
							{
								case "LlHTMLObject":
									item = new TableFieldHtml(DomItem.GhostModeCollectionMap[i]);
									break;
								case "LLChart":
									item = new TableFieldChart(DomItem.GhostModeCollectionMap[i]);
									break;
								case "LLGauge":
									item = new TableFieldGauge(DomItem.GhostModeCollectionMap[i]);
									break;
								case "LLPDF":
									item = new TableFieldPdf(DomItem.GhostModeCollectionMap[i]);
									break;
								case "LLDataGraphic":
									item = new TableFieldDataGraphic(DomItem.GhostModeCollectionMap[i]);
									break;
								case "LLCheckbox":
									item = new TableFieldCheckbox(DomItem.GhostModeCollectionMap[i]);
									break;
								default:
									item = new TableFieldExtensionObject(item.ObjectTypeLLX, DomItem.GhostModeCollectionMap[i]);
									break;
							}
							break;
						case "InputObject":
							switch (item.GetProperty("InputObjectType", true))
							{
								case "0": //Edit
									item = new TableInputFieldEdit(DomItem.GhostModeCollectionMap[i]);
									break;
								case "1": //Checkbox
									item = new TableInputFieldCheckbox(DomItem.GhostModeCollectionMap[i]);
									break;
								case "2": //Combobox
									item = new TableInputFieldComboBox(DomItem.GhostModeCollectionMap[i]);
									break;
								case "3": //Button
									item = new TableInputFieldButton(DomItem.GhostModeCollectionMap[i]);
									break;
							}
							break;
					}

					Insert(i, item);
				}

			}
			else
			{
				for (int i = 0; i < DomItem.ItemCount; i++)
				{
					TableField item = new TableField(string.Empty, DomItem[i]);

					switch (item.ObjectType)
					{
						case "Text":
							item = new TableFieldText(DomItem[i]);
							break;
						case "SubTableList":
							item = new TableFieldTable(DomItem[i]);
							break;
						case "RTFText":
							item = new TableFieldRtf(DomItem[i]);
							break;
						case "Drawing":
							item = new TableFieldDrawing(DomItem[i]);
							break;
						case "Barcode":
							item = new TableFieldBarcode(DomItem[i]);
							break;
						case "Chart":
							item = new TableFieldChart(DomItem[i]);
							break;
						case "LLX":
							switch (item.ObjectTypeLLX)
							{
								case "LlHTMLObject":
									item = new TableFieldHtml(DomItem[i]);
									break;
								case "LLChart":
									item = new TableFieldChart(DomItem[i]);
									break;
								case "LLGauge":
									item = new TableFieldGauge(DomItem[i]);
									break;
								case "LLPDF":
									item = new TableFieldPdf(DomItem[i]);
									break;
								case "LLDataGraphic":
									item = new TableFieldDataGraphic(DomItem[i]);
									break;
								case "LLCheckbox":
									item = new TableFieldCheckbox(DomItem[i]);
									break;
								default:
									item = new TableFieldExtensionObject(item.ObjectTypeLLX, DomItem[i]);
									break;
							}
							break;
						case "InputObject":
							switch (item.GetProperty("InputObjectType", true))
							{
								case "0": //Edit
									item = new TableInputFieldEdit(DomItem[i]);
									break;
								case "1": //Checkbox
									item = new TableInputFieldCheckbox(DomItem[i]);
									break;
								case "2": //Combobox
									item = new TableInputFieldComboBox(DomItem[i]);
									break;
								case "3": //Button
									item = new TableInputFieldButton(DomItem[i]);
									break;
							}
							break;
					}

					Insert(i, item);
				}
			}

		}

		/// <summary>
		/// Creates and adds a <see cref="TableFieldTable"/>.
		/// </summary>
		public TableFieldTable AddNewTable() { return new TableFieldTable(this); }

		/// <summary>
		/// Creates and adds a <see cref="TableFieldBarcode"/>.
		/// </summary>
		public TableFieldBarcode AddNewBarcode() { return new TableFieldBarcode(this); }

		/// <summary>
		/// Creates and adds a <see cref="TableFieldChart"/> of the specified type.
		/// </summary>
		/// <param name="type">Specifies the type of chart to add.</param>
		public TableFieldChart AddNewChart(LlChartType type) { return new TableFieldChart(type, this); }

		/// <summary>
		/// Creates and adds a <see cref="TableFieldDataGraphic"/>.
		/// </summary>
		public TableFieldDataGraphic AddNewDataGraphic() { return new TableFieldDataGraphic(this); }

		/// <summary>
		/// Creates and adds a <see cref="TableFieldExtensionObject"/>.
		/// </summary>
		public TableFieldExtensionObject AddNewExtensionObject(string name) { return new TableFieldExtensionObject(name, this); }

		/// <summary>
		/// Creates and adds a <see cref="TableFieldDrawing"/>.
		/// </summary>
		public TableFieldDrawing AddNewDrawing() { return new TableFieldDrawing(this); }

		/// <summary>
		/// Creates and adds a <see cref="TableFieldHtml"/>.
		/// </summary>
		public TableFieldHtml AddNewHtml() { return new TableFieldHtml(this); }

		/// <summary>
		/// Creates and adds a <see cref="TableFieldRtf"/>.
		/// </summary>
		public TableFieldRtf AddNewRtf() { return new TableFieldRtf(this); }

		/// <summary>
		/// Creates and adds a <see cref="TableFieldText"/>.
		/// </summary>
		public TableFieldText AddNewText() { return new TableFieldText(this); }

		/// <summary>
		/// Creates and adds a <see cref="TableFieldCheckbox"/>.
		/// </summary>
		public TableFieldCheckbox AddNewCheckbox() { return new TableFieldCheckbox(this); }

		/// <summary>
		/// Creates and adds a <see cref="TableFieldGauge"/> of the specified type.
		/// </summary>
		/// <param name="type">Specifies the type of gauge to add.</param>
		public TableFieldGauge AddNewGauge(LlDomGaugeType type) { return new TableFieldGauge(type, this); }

		/// <summary>
		/// Creates and adds a <see cref="TableFieldPdf"/>.
		/// </summary>
		public TableFieldPdf AddNewPdf() { return new TableFieldPdf(this); }

		/// <summary>
		/// Creates and adds an Input Control button of type <see cref="TableInputFieldButton"/>.
		/// </summary>
		public TableInputFieldButton AddNewInputButton() { return new TableInputFieldButton(this); }

		/// <summary>
		/// Creates and adds an Input Control Checkbox of type <see cref="TableInputFieldCheckbox"/>.
		/// </summary>
		public TableInputFieldCheckbox AddNewInputCheckbox() { return new TableInputFieldCheckbox(this); }

		/// <summary>
		/// Creates and adds an Input Control ComboBox of type <see cref="TableInputFieldComboBox"/>.
		/// </summary>
		public TableInputFieldComboBox AddNewInputComboBox() { return new TableInputFieldComboBox(this); }

		/// <summary>
		/// Creates and adds an Input Control Edit of type <see cref="TableInputFieldEdit"/>.
		/// </summary>
		public TableInputFieldEdit AddNewInputEdit() { return new TableInputFieldEdit(this); }
	}

}
