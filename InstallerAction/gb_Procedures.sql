CREATE PROCEDURE [gb_SelectStoredProcedureParameters]
	@stored_procedure_name char(500)
AS
SELECT PARAMETER_NAME, DATA_TYPE, CHARACTER_MAXIMUM_LENGTH, PARAMETER_MODE FROM INFORMATION_SCHEMA.PARAMETERS
WHERE SPECIFIC_NAME = rtrim(@stored_procedure_name) ORDER BY ORDINAL_POSITION
go
CREATE PROCEDURE [gb_AccountInsert]
	@account_guid char(36),
	@name nvarchar(50),
	@password nvarchar(50),
	@is_admin bit,
	@email nvarchar(100),
	@config_xml ntext,
	@expiration datetime,
	@notes ntext,
	@date_added datetime
AS
INSERT INTO [Account] ([account_guid], [name], [password], [is_admin], [email], [config_xml], [expiration], [notes], [date_added])
VALUES (@account_guid, @name, @password, @is_admin, @email, @config_xml, @expiration, @notes, @date_added)
go
CREATE PROCEDURE [gb_AccountUpdate]
	@account_guid char(36),
	@name nvarchar(50),
	@password nvarchar(50),
	@is_admin bit,
	@email nvarchar(100),
	@config_xml ntext,
	@expiration datetime,
	@notes ntext,
	@date_added datetime,
	@Original_account_guid char(36),
	@Original_time_stamp timestamp
AS
UPDATE [Account] SET [account_guid] = @account_guid, [name] = @name, [password] = @password, [is_admin] = @is_admin, [email] = @email, [config_xml] = @config_xml, [expiration] = @expiration, [notes] = @notes, [date_added] = @date_added
WHERE [account_guid] = @Original_account_guid AND [time_stamp] = @Original_time_stamp
go
CREATE PROCEDURE [gb_AccountDelete]
	@Original_account_guid char(36),
	@Original_time_stamp timestamp
AS
DELETE FROM [Account] WHERE [account_guid] = @Original_account_guid AND [time_stamp] = @Original_time_stamp
go
CREATE PROCEDURE [gb_AccountLinkInsert]
	@account_link_guid char(36),
	@account_guid char(36),
	@buddy_guid char(36)
AS
INSERT INTO [ACCOUNT_LINK] ([account_link_guid], [account_guid], [buddy_guid])
VALUES (@account_link_guid, @account_guid, @buddy_guid)
go
CREATE PROCEDURE [gb_AccountLinkUpdate]
	@account_link_guid char(36),
	@account_guid char(36),
	@buddy_guid char(36),
	@Original_account_link_guid char(36),
	@Original_time_stamp timestamp
AS
UPDATE [ACCOUNT_LINK] SET [account_link_guid] = @account_link_guid, [account_guid] = @account_guid, [buddy_guid] = @buddy_guid
WHERE [account_link_guid] = @Original_account_link_guid AND [time_stamp] = @Original_time_stamp
go
CREATE PROCEDURE [gb_AccountLinkDelete]
	@Original_account_link_guid char(36),
	@Original_time_stamp timestamp
AS
DELETE FROM [ACCOUNT_LINK] WHERE [account_link_guid] = @Original_account_link_guid AND [time_stamp] = @Original_time_stamp
go
CREATE PROCEDURE [gb_AppearanceInsert]
	@appearance_guid char(36),
	@account_guid char(36),
	@name nvarchar(50),
	@back_color int,
	@fore_color int
AS
INSERT INTO [APPEARANCE] ([appearance_guid], [account_guid], [name], [back_color], [fore_color])
VALUES (@appearance_guid, @account_guid, @name, @back_color, @fore_color)
go
CREATE PROCEDURE [gb_AppearanceUpdate]
	@appearance_guid char(36),
	@account_guid char(36),
	@name nvarchar(50),
	@back_color int,
	@fore_color int,
	@Original_appearance_guid char(36),
	@Original_time_stamp timestamp
AS
UPDATE [APPEARANCE] SET [appearance_guid] = @appearance_guid, [account_guid] = @account_guid, [name] = @name, [back_color] = @back_color, [fore_color] = @fore_color
WHERE [appearance_guid] = @Original_appearance_guid AND [time_stamp] = @Original_time_stamp
go
CREATE PROCEDURE [gb_AppearanceDelete]
	@Original_appearance_guid char(36),
	@Original_time_stamp timestamp
AS
DELETE FROM [APPEARANCE] WHERE [appearance_guid] = @Original_appearance_guid AND [time_stamp] = @Original_time_stamp
go
CREATE PROCEDURE [gb_AppearanceSelect]
	@account_guid char(36)
AS
SELECT * FROM [APPEARANCE] WHERE [account_guid] = @account_guid
go
CREATE PROCEDURE [gb_AppearanceSelectById]
	@account_guid char(36),
	@appearance_guid char(36)
AS
SELECT * FROM [APPEARANCE] WHERE [account_guid] = @account_guid AND [appearance_guid] = @appearance_guid
go
CREATE PROCEDURE [gb_AppointmentInsert]
	@appointment_guid char(36),
	@account_guid char(36),
	@appearance_guid char(36),
	@room_guid char(36),
	@recurrence_guid char(36),
	@start_date datetime,
	@end_date datetime,
	@subject nvarchar(255),
	@notes ntext
AS
INSERT INTO [APPOINTMENT] ([appointment_guid], [account_guid], [appearance_guid], [room_guid], [recurrence_guid], [start_date], [end_date], [subject], [notes])
VALUES (@appointment_guid, @account_guid, @appearance_guid, @room_guid, @recurrence_guid, @start_date, @end_date, @subject, @notes)
go
CREATE PROCEDURE [gb_AppointmentUpdate]
	@appointment_guid char(36),
	@account_guid char(36),
	@appearance_guid char(36),
	@room_guid char(36),
	@recurrence_guid char(36),
	@start_date datetime,
	@end_date datetime,
	@subject nvarchar(255),
	@notes ntext,
	@Original_appointment_guid char(36),
	@Original_time_stamp timestamp
AS
UPDATE [APPOINTMENT] SET [appointment_guid] = @appointment_guid, [account_guid] = @account_guid, [appearance_guid] = @appearance_guid, [room_guid] = @room_guid, [recurrence_guid] = @recurrence_guid, [start_date] = @start_date, [end_date] = @end_date, [subject] = @subject, [notes] = @notes
WHERE [appointment_guid] = @Original_appointment_guid AND [time_stamp] = @Original_time_stamp
go
CREATE PROCEDURE [gb_AppointmentDelete]
	@Original_appointment_guid char(36),
	@Original_time_stamp timestamp
AS
DELETE FROM [APPOINTMENT] WHERE [appointment_guid] = @Original_appointment_guid AND [time_stamp] = @Original_time_stamp
go
CREATE PROCEDURE [gb_AppointmentSelect]
	@account_guid char(36)
AS
SELECT * FROM [APPOINTMENT] WHERE [account_guid] = @account_guid
go
CREATE PROCEDURE [gb_AppointmentSelectById]
	@account_guid char(36),
	@appointment_guid char(36)
AS
SELECT * FROM [APPOINTMENT] WHERE [account_guid] = @account_guid AND [appointment_guid] = @appointment_guid
go
CREATE PROCEDURE [gb_CategoryInsert]
	@category_guid char(36),
	@account_guid char(36),
	@name nvarchar(50),
	@color int
AS
INSERT INTO [CATEGORY] ([category_guid], [account_guid], [name], [color])
VALUES (@category_guid, @account_guid, @name, @color)
go
CREATE PROCEDURE [gb_CategoryUpdate]
	@category_guid char(36),
	@account_guid char(36),
	@name nvarchar(50),
	@color int,
	@Original_category_guid char(36),
	@Original_time_stamp timestamp
AS
UPDATE [CATEGORY] SET [category_guid] = @category_guid, [account_guid] = @account_guid, [name] = @name, [color] = @color
WHERE [category_guid] = @Original_category_guid AND [time_stamp] = @Original_time_stamp
go
CREATE PROCEDURE [gb_CategoryDelete]
	@Original_category_guid char(36),
	@Original_time_stamp timestamp
AS
DELETE FROM [CATEGORY] WHERE [category_guid] = @Original_category_guid AND [time_stamp] = @Original_time_stamp
go
CREATE PROCEDURE [gb_CategorySelect]
	@account_guid char(36)
AS
SELECT * FROM [CATEGORY] WHERE [account_guid] = @account_guid
go
CREATE PROCEDURE [gb_CategorySelectById]
	@account_guid char(36),
	@category_guid char(36)
AS
SELECT * FROM [CATEGORY] WHERE [account_guid] = @account_guid AND [category_guid] = @category_guid
go
CREATE PROCEDURE [gb_ProviderInsert]
	@provider_guid char(36),
	@account_guid char(36),
	@name nvarchar(50),
	@color int
AS
INSERT INTO [PROVIDER] ([provider_guid], [account_guid], [name], [color])
VALUES (@provider_guid, @account_guid, @name, @color)
go
CREATE PROCEDURE [gb_ProviderUpdate]
	@provider_guid char(36),
	@account_guid char(36),
	@name nvarchar(50),
	@color int,
	@Original_provider_guid char(36),
	@Original_time_stamp timestamp
AS
UPDATE [PROVIDER] SET [provider_guid] = @provider_guid, [account_guid] = @account_guid, [name] = @name, [color] = @color
WHERE [provider_guid] = @Original_provider_guid AND [time_stamp] = @Original_time_stamp
go
CREATE PROCEDURE [gb_ProviderDelete]
	@Original_provider_guid char(36),
	@Original_time_stamp timestamp
AS
DELETE FROM [PROVIDER] WHERE [provider_guid] = @Original_provider_guid AND [time_stamp] = @Original_time_stamp
go
CREATE PROCEDURE [gb_ProviderSelect]
	@account_guid char(36)
AS
SELECT * FROM [PROVIDER] WHERE [account_guid] = @account_guid
go
CREATE PROCEDURE [gb_ProviderSelectById]
	@account_guid char(36),
	@provider_guid char(36)
AS
SELECT * FROM [PROVIDER] WHERE [account_guid] = @account_guid AND [provider_guid] = @provider_guid
go
CREATE PROCEDURE [gb_ResourceInsert]
	@resource_guid char(36),
	@account_guid char(36),
	@name nvarchar(50),
	@color int
AS
INSERT INTO [RESOURCE] ([resource_guid], [account_guid], [name], [color])
VALUES (@resource_guid, @account_guid, @name, @color)
go
CREATE PROCEDURE [gb_ResourceUpdate]
	@resource_guid char(36),
	@account_guid char(36),
	@name nvarchar(50),
	@color int,
	@Original_resource_guid char(36),
	@Original_time_stamp timestamp
AS
UPDATE [RESOURCE] SET [resource_guid] = @resource_guid, [account_guid] = @account_guid, [name] = @name, [color] = @color
WHERE [resource_guid] = @Original_resource_guid AND [time_stamp] = @Original_time_stamp
go
CREATE PROCEDURE [gb_ResourceDelete]
	@Original_resource_guid char(36),
	@Original_time_stamp timestamp
AS
DELETE FROM [RESOURCE] WHERE [resource_guid] = @Original_resource_guid AND [time_stamp] = @Original_time_stamp
go
CREATE PROCEDURE [gb_ResourceSelect]
	@account_guid char(36)
AS
SELECT * FROM [RESOURCE] WHERE [account_guid] = @account_guid
go
CREATE PROCEDURE [gb_ResourceSelectById]
	@account_guid char(36),
	@resource_guid char(36)
AS
SELECT * FROM [RESOURCE] WHERE [account_guid] = @account_guid AND [resource_guid] = @resource_guid
go
CREATE PROCEDURE [gb_RoomInsert]
	@room_guid char(36),
	@account_guid char(36),
	@name nvarchar(50)
AS
INSERT INTO [ROOM] ([room_guid], [account_guid], [name])
VALUES (@room_guid, @account_guid, @name)
go
CREATE PROCEDURE [gb_RoomUpdate]
	@room_guid char(36),
	@account_guid char(36),
	@name nvarchar(50),
	@Original_room_guid char(36),
	@Original_time_stamp timestamp
AS
UPDATE [ROOM] SET [room_guid] = @room_guid, [account_guid] = @account_guid, [name] = @name
WHERE [room_guid] = @Original_room_guid AND [time_stamp] = @Original_time_stamp
go
CREATE PROCEDURE [gb_RoomDelete]
	@Original_room_guid char(36),
	@Original_time_stamp timestamp
AS
DELETE FROM [ROOM] WHERE [room_guid] = @Original_room_guid AND [time_stamp] = @Original_time_stamp
go
CREATE PROCEDURE [gb_RoomSelect]
	@account_guid char(36)
AS
SELECT * FROM [ROOM] WHERE [account_guid] = @account_guid
go
CREATE PROCEDURE [gb_RoomSelectById]
	@account_guid char(36),
	@room_guid char(36)
AS
SELECT * FROM [ROOM] WHERE [account_guid] = @account_guid AND [room_guid] = @room_guid
go
CREATE PROCEDURE [gb_RecurrenceInsert]
	@recurrence_guid char(36),
	@account_guid char(36),
	@recurrence_type int,
	@interval_value int,
	@end_date datetime
AS
INSERT INTO [RECURRENCE] ([recurrence_guid], [account_guid], [recurrence_type], [interval_value], [end_date])
VALUES (@recurrence_guid, @account_guid, @recurrence_type, @interval_value, @end_date)
go
CREATE PROCEDURE [gb_RecurrenceUpdate]
	@recurrence_guid char(36),
	@account_guid char(36),
	@recurrence_type int,
	@interval_value int,
	@end_date datetime,
	@Original_recurrence_guid char(36),
	@Original_time_stamp timestamp
AS
UPDATE [RECURRENCE] SET [recurrence_guid] = @recurrence_guid, [account_guid] = @account_guid, [recurrence_type] = @recurrence_type, [interval_value] = @interval_value, [end_date] = @end_date
WHERE [recurrence_guid] = @Original_recurrence_guid AND [time_stamp] = @Original_time_stamp
go
CREATE PROCEDURE [gb_RecurrenceDelete]
	@Original_recurrence_guid char(36),
	@Original_time_stamp timestamp
AS
DELETE FROM [RECURRENCE] WHERE [recurrence_guid] = @Original_recurrence_guid AND [time_stamp] = @Original_time_stamp
go
CREATE PROCEDURE [gb_RecurrenceSelect]
	@account_guid char(36)
AS
SELECT * FROM [RECURRENCE] WHERE [account_guid] = @account_guid
go
CREATE PROCEDURE [gb_RecurrenceSelectById]
	@account_guid char(36),
	@recurrence_guid char(36)
AS
SELECT * FROM [RECURRENCE] WHERE [account_guid] = @account_guid AND [recurrence_guid] = @recurrence_guid
go
CREATE PROCEDURE [gb_AppointmentCategoryInsert]
	@appointment_guid char(36),
	@category_guid char(36)
AS
INSERT INTO [APPOINTMENT_CATEGORY] ([appointment_guid], [category_guid]) VALUES (@appointment_guid, @category_guid)
go
CREATE PROCEDURE [gb_AppointmentCategoryDelete]
	@Original_appointment_guid char(36),
	@Original_category_guid char(36)
AS
DELETE FROM [APPOINTMENT_CATEGORY] WHERE [appointment_guid] = @Original_appointment_guid AND [category_guid] = @Original_category_guid
go
CREATE PROCEDURE [gb_AppointmentCategorySelect]
	@appointment_guid char(36)
AS
SELECT * FROM [APPOINTMENT_CATEGORY] WHERE [appointment_guid] = @appointment_guid
go
CREATE PROCEDURE [gb_AppointmentCategorySelectByAppointments]
	@xml ntext
AS
SELECT * FROM [APPOINTMENT_CATEGORY] WHERE charindex([appointment_guid], @xml) > 0
go
CREATE PROCEDURE [gb_AppointmentProviderInsert]
	@appointment_guid char(36),
	@provider_guid char(36)
AS
INSERT INTO [APPOINTMENT_PROVIDER] ([appointment_guid], [provider_guid]) VALUES (@appointment_guid, @provider_guid)
go
CREATE PROCEDURE [gb_AppointmentProviderDelete]
	@Original_appointment_guid char(36),
	@Original_provider_guid char(36)
AS
DELETE FROM [APPOINTMENT_PROVIDER] WHERE [appointment_guid] = @Original_appointment_guid AND [provider_guid] = @Original_provider_guid
go
CREATE PROCEDURE [gb_AppointmentProviderSelect]
	@appointment_guid char(36)
AS
SELECT * FROM [APPOINTMENT_PROVIDER] WHERE [appointment_guid] = @appointment_guid
go
CREATE PROCEDURE [gb_AppointmentProviderSelectByAppointments]
	@xml ntext
AS
SELECT * FROM [APPOINTMENT_PROVIDER] WHERE charindex([appointment_guid], @xml) > 0
go
CREATE PROCEDURE [gb_AppointmentResourceInsert]
	@appointment_guid char(36),
	@resource_guid char(36)
AS
INSERT INTO [APPOINTMENT_RESOURCE] ([appointment_guid], [resource_guid]) VALUES (@appointment_guid, @resource_guid)
go
CREATE PROCEDURE [gb_AppointmentResourceDelete]
	@Original_appointment_guid char(36),
	@Original_resource_guid char(36)
AS
DELETE FROM [APPOINTMENT_RESOURCE] WHERE [appointment_guid] = @Original_appointment_guid AND [resource_guid] = @Original_resource_guid
go
CREATE PROCEDURE [gb_AppointmentResourceSelect]
	@appointment_guid char(36)
AS
SELECT * FROM [APPOINTMENT_RESOURCE] WHERE [appointment_guid] = @appointment_guid
go
CREATE PROCEDURE [gb_AppointmentResourceSelectByAppointments]
	@xml ntext
AS
SELECT * FROM [APPOINTMENT_RESOURCE] WHERE charindex([appointment_guid], @xml) > 0
go
CREATE PROCEDURE [gb_AppearanceSelectByAppointments]
	@xml ntext
AS
SELECT * FROM [APPEARANCE] WHERE charindex([appearance_guid], @xml) > 0
go
CREATE PROCEDURE [gb_RoomSelectByAppointments]
	@xml ntext
AS
SELECT * FROM [ROOM] WHERE charindex([room_guid], @xml) > 0
go
CREATE PROCEDURE [gb_CategorySelectByAppointmentCategorys]
	@xml ntext
AS
SELECT * FROM [CATEGORY] WHERE charindex([category_guid], @xml) > 0
go
CREATE PROCEDURE [gb_ProviderSelectByAppointmentProviders]
	@xml ntext
AS
SELECT * FROM [PROVIDER] WHERE charindex([provider_guid], @xml) > 0
go
CREATE PROCEDURE [gb_ResourceSelectByAppointmentResources]
	@xml ntext
AS
SELECT * FROM [RESOURCE] WHERE charindex([resource_guid], @xml) > 0
go
CREATE PROCEDURE [gb_AppointmentSelectByDateRange]
	@account_guid char(36),
	@start_date datetime,
	@end_date datetime
AS
SELECT * FROM [APPOINTMENT] WHERE [account_guid] = @account_guid AND [start_date] >= @start_date AND [start_date] < @end_date
go
CREATE PROCEDURE [gb_AccountSelect]
	@account_guid char(36),
	@name nvarchar(50),
	@password nvarchar(50)
AS
SELECT * FROM [Account]
WHERE EXISTS (SELECT * FROM [Account] WHERE [name] = @name AND [password] = @password AND [is_admin] = 1)
OR ([account_guid] = @account_guid AND [name] = @name AND [password] = @password)
go
CREATE PROCEDURE [gb_AccountSelectById]
	@account_guid char(36),
	@password nvarchar(50)
AS
SELECT * FROM [Account] WHERE [account_guid] = @account_guid AND [password] = @password
go
CREATE PROCEDURE [gb_AccountSelectByLogin]
	@name nvarchar(50),
	@password nvarchar(50)
AS
SELECT * FROM [Account] WHERE [name] = @name AND [password] = @password
go
CREATE PROCEDURE [gb_AccountSelectByBuddy]
	@buddy_guid char(36)
AS
SELECT * FROM [Account] WHERE [account_guid] IN (SELECT [account_guid] FROM [ACCOUNT_LINK] WHERE [buddy_guid] = @buddy_guid)
go
CREATE PROCEDURE [gb_AccountLinkSelect]
	@account_guid char(36)
AS
SELECT * FROM [ACCOUNT_LINK] WHERE @account_guid IS NULL OR [account_guid] = @account_guid
go
CREATE PROCEDURE [gb_AccountLinkSelectById]
	@account_link_guid char(36)
AS
SELECT * FROM [ACCOUNT_LINK] WHERE [account_link_guid] = @account_link_guid
go
CREATE PROCEDURE [gb_AccountLinkSelectByBuddy]
	@buddy_guid char(36)
AS
SELECT * FROM [ACCOUNT_LINK] WHERE [buddy_guid] = @buddy_guid
go
