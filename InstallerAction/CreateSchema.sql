-- Creates the tables of the scheduling database and the data the clients need.
-- Each statement ends with a semicolon; time_stamp columns are rowversions, new on every insert and update.

CREATE TABLE [Account] (
	[account_guid] char(36) NOT NULL PRIMARY KEY,
	[name] nvarchar(50) NOT NULL,
	[password] nvarchar(50) NULL,
	[is_admin] bit NOT NULL,
	[email] nvarchar(100) NULL,
	[config_xml] ntext NULL,
	[expiration] datetime NULL,
	[notes] ntext NULL,
	[date_added] datetime NULL,
	[time_stamp] timestamp
);

CREATE TABLE [ACCOUNT_LINK] (
	[account_link_guid] char(36) NOT NULL PRIMARY KEY,
	[account_guid] char(36) NULL,
	[buddy_guid] char(36) NOT NULL,
	[time_stamp] timestamp
);

CREATE TABLE [APPEARANCE] (
	[appearance_guid] char(36) NOT NULL PRIMARY KEY,
	[account_guid] char(36) NULL,
	[name] nvarchar(50) NULL,
	[back_color] int NULL,
	[fore_color] int NULL,
	[time_stamp] timestamp
);

CREATE TABLE [APPOINTMENT] (
	[appointment_guid] char(36) NOT NULL PRIMARY KEY,
	[account_guid] char(36) NULL,
	[appearance_guid] char(36) NULL,
	[room_guid] char(36) NULL,
	[recurrence_guid] char(36) NULL,
	[start_date] datetime NOT NULL,
	[end_date] datetime NOT NULL,
	[subject] nvarchar(255) NULL,
	[notes] ntext NULL,
	[time_stamp] timestamp
);

CREATE TABLE [CATEGORY] (
	[category_guid] char(36) NOT NULL PRIMARY KEY,
	[account_guid] char(36) NULL,
	[name] nvarchar(50) NOT NULL,
	[color] int NOT NULL,
	[time_stamp] timestamp
);

CREATE TABLE [PROVIDER] (
	[provider_guid] char(36) NOT NULL PRIMARY KEY,
	[account_guid] char(36) NULL,
	[name] nvarchar(50) NOT NULL,
	[color] int NOT NULL,
	[time_stamp] timestamp
);

CREATE TABLE [RESOURCE] (
	[resource_guid] char(36) NOT NULL PRIMARY KEY,
	[account_guid] char(36) NULL,
	[name] nvarchar(50) NOT NULL,
	[color] int NOT NULL,
	[time_stamp] timestamp
);

CREATE TABLE [ROOM] (
	[room_guid] char(36) NOT NULL PRIMARY KEY,
	[account_guid] char(36) NULL,
	[name] nvarchar(50) NOT NULL,
	[time_stamp] timestamp
);

CREATE TABLE [RECURRENCE] (
	[recurrence_guid] char(36) NOT NULL PRIMARY KEY,
	[account_guid] char(36) NULL,
	[recurrence_type] int NOT NULL,
	[interval_value] int NULL,
	[end_date] datetime NULL,
	[time_stamp] timestamp
);

CREATE TABLE [APPOINTMENT_CATEGORY] (
	[appointment_guid] char(36) NOT NULL,
	[category_guid] char(36) NOT NULL,
	PRIMARY KEY ([appointment_guid], [category_guid])
);

CREATE TABLE [APPOINTMENT_PROVIDER] (
	[appointment_guid] char(36) NOT NULL,
	[provider_guid] char(36) NOT NULL,
	PRIMARY KEY ([appointment_guid], [provider_guid])
);

CREATE TABLE [APPOINTMENT_RESOURCE] (
	[appointment_guid] char(36) NOT NULL,
	[resource_guid] char(36) NOT NULL,
	PRIMARY KEY ([appointment_guid], [resource_guid])
);

-- The clients' built-in account, which is also the administrator login of their Accounts dialog.
INSERT INTO [Account] ([account_guid], [name], [password], [is_admin], [email], [config_xml], [expiration], [notes], [date_added])
VALUES ('00000000-0000-0000-0000-000000000000', 'admin', 'password', 1, '', '', NULL, 'Administrator', '2005-01-01 00:00:00.000');
